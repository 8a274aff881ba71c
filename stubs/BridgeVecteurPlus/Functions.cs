// Stand-in for BridgeVecteurPlus (the client of the partner's price web service and its
// sign-in): no partner server is reachable here, so signing in and uploading fail as they do
// against an unreachable server, and asking for credentials ends with "abandon".
using System.Net;
using System.Windows.Forms;

namespace BridgeVecteurPlus
{
    /// <summary>Calls of the partner service.</summary>
    public static class Functions
    {
        private const string Unreachable = "The partner price service cannot be reached from this computer.";

        /// <summary>Signs in and returns the session token; the service is unreachable, so it throws.</summary>
        public static string Login(string route, string login, string password)
        {
            throw new WebException(Unreachable + " (" + route + ")", WebExceptionStatus.ConnectFailure);
        }

        /// <summary>
        /// Asks for the partner credentials and signs in: -1 abandons, 1 gives the token in message,
        /// 0 asks again. Without a reachable service the user is told so and -1 is returned.
        /// </summary>
        public static int GetCredentials(string settingsFile, ref string message)
        {
            message = Unreachable;
            MessageBox.Show(Unreachable, "Partner service", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            return -1;
        }

        /// <summary>
        /// Lets the user choose a project of the service and gives its identifier (with whether the
        /// signing in was refused and whether every WBS part is a minute). Without a reachable
        /// service the user is told so and no project ("") is given.
        /// </summary>
        public static string GetProjectIdentifier(ref bool credentialInvalid, ref bool allWbsPartsAreMinutes)
        {
            credentialInvalid = false;
            allWbsPartsAreMinutes = false;
            MessageBox.Show(Unreachable, "Partner service", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            return "";
        }

        /// <summary>Downloads the price file of a project into the working directory; the service is unreachable, so it throws.</summary>
        public static string GetQdvFile(string apiUrl, string projectId, string connectionString, string workingDirectory)
        {
            throw new WebException(Unreachable + " (" + apiUrl + ")", WebExceptionStatus.ConnectFailure);
        }

        /// <summary>Uploads a price file; the service is unreachable, so it throws.</summary>
        public static string UploadQdvFile(string route, string identifier, string token, string file)
        {
            throw new WebException(Unreachable + " (" + route + ")", WebExceptionStatus.ConnectFailure);
        }
    }
}
