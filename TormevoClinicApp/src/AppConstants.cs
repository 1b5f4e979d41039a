/*
 * Defines string keys for navigation parameters: id, context and preferences.
 */
namespace Tormevo.Clinic.App
{
    public class AppConstants
    {
        public const string Navigation_Key_Id = "id";
        public const string Navigation_Key_Context = "context";
        public const string Navigation_Key_Preferences = "preferences";
    }
}
