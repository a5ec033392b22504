/*
 * Pairs a StrategyType with its localized names for the strategy lists. The full name is looked up
 * once in the constructor and cached in Value, so UpdateOnCultureChanged must be called after a
 * culture change to refresh it. GetValueForGrid, by contrast, looks up the short name on every
 * call. Both key arrays are indexed by the enum's integer value.
 */
using System;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.Model.Calculations.Strategies;

namespace EvtaTro.Tools.StrategyOptimizer.View.Data
{
	/// <summary>
	/// A strategy as listed in the available and selected lists: Index is the StrategyType value,
	/// Value its localized name. Lists sort by Index; equal types are equal.
	/// </summary>
	public class StrategyData : IComparable<StrategyData>
	{
		// Name keys in StrategyType order; the grid uses the short names.
		private static readonly string[] s_Keys =
		{
			"label.long.call.titlecase", "label.long.put.titlecase", "label.long.cal.spread.titlecase", "label.long.put.spread.titlecase",
			"label.long.call.calendar.spread.titlecase", "label.long.put.calendar.spread.titlecase", "label.long.straddle.titlecase", "label.long.strangle.titlecase",
			"label.short.call.unlimitted.risk.titlecase", "label.short.put.unlimitted.risk.titlecase", "label.short.call.spread.titlecase", "label.short.put.spread.titlecase",
			"label.short.call.calendar.spread.titlecase", "label.short.put.calendar.spread.titlecase", "label.short.straddle.titlecase", "label.short.strangle.titlecase"
		};

		/// <summary>
		/// Must stay parallel to s_Keys: sixteen entries, one per index.
		/// </summary>
		private static readonly string[] s_GridKeys =
		{
			"label.long.call.titlecase", "label.long.put.titlecase", "label.long.call.spr.titlecase", "label.long.put.spr.titlecase",
			"label.long.call.cal.spr.titlecase", "label.long.put.cal.spr.titlecase", "label.long.straddle.titlecase", "label.long.strangle.titlecase",
			"label.short.call.titlecase", "label.short.put.titlecase", "label.short.call.spr.titlecase", "label.short.put.spr.titlecase",
			"label.short.call.cal.spr.titlecase", "label.short.put.cal.spr.titlecase", "label.short.straddle.titlecase", "label.short.strangle.titlecase"
		};

		private readonly ILanguageService m_LanguageService;

		public StrategyData(StrategyType strategyType, ILanguageService languageService)
		{
			StrategyType = strategyType;
			m_LanguageService = languageService;
			// Fills Value at construction, so the lists can show the name before any culture
			// change happens.
			UpdateOnCultureChanged();
		}

		public StrategyType StrategyType { get; }

		public int Index => (int)StrategyType;

		public string Value { get; private set; }

		public string GetValue() => Value;

		public string GetValueForGrid() => m_LanguageService.GetString(s_GridKeys[Index]);

		public void UpdateOnCultureChanged()
		{
			Value = m_LanguageService.GetString(s_Keys[Index]);
		}

		/// <summary>
		/// Null sorts before any instance; otherwise the enum values decide, e.g. Index 2 against
		/// Index 5 gives a negative result.
		/// </summary>
		public int CompareTo(StrategyData other) => other == null ? 1 : Index.CompareTo(other.Index);

		public override bool Equals(object obj) => obj is StrategyData other && other.StrategyType == StrategyType;

		/// <summary>
		/// Uses the enum value, matching Equals on StrategyType, so equal items share a hash.
		/// </summary>
		public override int GetHashCode() => Index;

		public override string ToString() => Value;
	}
}
