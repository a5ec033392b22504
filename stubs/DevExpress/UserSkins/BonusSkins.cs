// Stand-in for DevExpress.UserSkins of the DevExpress WinForms library (not the vendor's code): there are no extra skins to register.
namespace DevExpress.UserSkins
{
    public static class BonusSkins
    {
        public static void Register() { }
    }
}
