/*
 * Collects the resource keys passed to the language service for messages, date-editor buttons,
 * execution confirmation, settings labels and group captions. Each constant is only a key, and the
 * displayed text comes from the language service lookup.
 */
namespace EvtaTro.Tools.Common.UI.Controls
{
    public class Strings
    {
        public const string MessageOrderPlacementNotSupported = "tools.message.orderplacementnotsupported";
        public const string MessageOrdersPlacedSuccessfully = "tools.message.ordersplacedsuccessfully";
        public const string DateEditBtnClear = "tools.dateedit.btn.clear";
        public const string DateEditBtnToday = "tools.dateedit.btn.today";
        public const string ConfirmExecuteText = "tools.risk.message.executetext";
        public const string ConfirmExecuteCaption = "tools.risk.message.executecaption";
        /// <summary>
        /// Label keys for the settings inputs. LblSpred holds the spread key, and LblInterest,
        /// LblLower and LblUpper are shared parts combined with the others.
        /// </summary>
        public const string LblCrux = "tools.common.lbl.crux";
        public const string LblAtmVol = "tools.common.lbl.atmvol";
        public const string LblStrikeInc = "tools.common.lbl.strikeinc";
        public const string LblSpred = "tools.common.lbl.spread";
        public const string LblDomestic = "tools.common.lbl.domestic";
        public const string LblForeign = "tools.common.lbl.foreign";
        public const string LblInterest = "tools.common.lbl.interest";
        public const string LblSlope = "tools.common.lbl.slope";
        public const string LblCurve = "tools.common.lbl.curve";
        public const string LblLower = "tools.common.lbl.lower";
        public const string LblUpper = "tools.common.lbl.upper";
        /// <summary>
        /// These values equal the literal keys used in SettingsViewModel.Caption. That code does
        /// not read these constants, so changing one here leaves the caption as it is.
        /// </summary>
        public const string GroupCurrentSetting = "tools.model.group.currentsettings";
        public const string GroupModifiedSettings = "tools.model.group.modifiedsettings";
        public const string MessageSomeOrdersWereNotPlaced = "tools.message.someorderswerenotplaced";
    }
}
