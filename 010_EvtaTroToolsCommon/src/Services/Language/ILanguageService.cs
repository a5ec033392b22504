/*
 * Localization contract: looks up strings by key, with or without a fallback, names months,
 * formats and parses dates, and switches culture, raising CultureChanged.
 */
using System;
using System.Globalization;

namespace EvtaTro.Tools.Common.Services.Language
{
    public interface ILanguageService
    {
        string GetString(string key);

        string GetStringWithDefault(string key, string defaultValue);

        string GetMonthName(int month);

        string GetShortMonthName(int month);

        string FormatDate(DateTime date, string format);

        DateTime ParseDateTime(string time);

        void ApplyCulture();

        void ChangeCulture(string culture);

        event EventHandler CultureChanged;

        CultureInfo CurrentCulture { get; }
    }
}
