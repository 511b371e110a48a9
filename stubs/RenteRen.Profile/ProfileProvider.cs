// Stand-in for the photo gallery vendor's profile library (RenteRen.Profile): the avatar of a user as the
// chosen profile module keeps it. Here the only profile is DNN's own: the user's "Photo" profile property.
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Users;

namespace RenteRen.Profile
{
    public class ProfileProvider
    {
        private readonly PortalSettings portalSettings;

        private ProfileProvider(PortalSettings portalSettings)
        {
            this.portalSettings = portalSettings;
        }

        /// <summary>The provider of the given name; DNN's own profile when no name is chosen.</summary>
        public static ProfileProvider Instance(string providerName, PortalSettings portalSettings, int profileModuleId)
        {
            return new ProfileProvider(portalSettings);
        }

        /// <summary>The address of the user's picture, or "" when the user has none (the caller then shows its default).</summary>
        public string GetAvatar(int portalId, int userId)
        {
            UserInfo user = UserController.GetUser(portalId, userId, false);
            if (user == null) return "";
            string photo = user.Profile.GetPropertyValue("Photo");
            if (string.IsNullOrEmpty(photo)) return "";
            return photo.StartsWith("/") || photo.StartsWith("http") ? photo : portalSettings.HomeDirectory + photo;
        }
    }
}
