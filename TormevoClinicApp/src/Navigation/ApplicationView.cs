/*
 * Views the app can navigate to, including None and Unknown values.
 */
namespace Tormevo.Clinic.App.Navigation {
    public enum ApplicationView {
        None,
        Interstitial,
        Default,
        Welcome,
        Start,
        Maintenance,
        NoConnectivity,
        About,
        Debug,
        Unknown
    }
}
