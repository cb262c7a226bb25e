/*
 * Checks a web endpoint for a newer release and, when one is offered, downloads an installer and
 * launches it. On load, checkUpdate sends the current version with a header read from the ini file
 * and parses the JSON reply. If an update is offered, it stores appUrl in LinkUpdate and enables
 * the action button. Clicking that button saves the file under a random name in the data folder
 * and shows progress on the button. On completion the saved file is started and the application
 * shuts down.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using Library.Common;
using Newtonsoft.Json.Linq;

namespace Updater
{
    public sealed partial class UpdateWindow : Window
    {
        /// <summary>
        /// Query string carrying the running version, used as the request address.
        /// </summary>
        private string VersionUpdate;
        /// <summary>
        /// Stays empty until a reply with updateStatus 0 supplies appUrl; only that branch enables
        /// the button that starts the download.
        /// </summary>
        private string LinkUpdate;
        private string DownloadUrl;
        /// <summary>
        /// The completion handler rebuilds the full path from this name to start the same file.
        /// </summary>
        private string DownloadFileName;

        public UpdateWindow()
        {
            VersionUpdate = "?version=" + Info.AppV;
            LinkUpdate = string.Empty;
            DownloadUrl = string.Empty;
            DownloadFileName = string.Empty;
            InitializeComponent();
        }

        private async void BTN_Loaded(object sender, RoutedEventArgs e)
        {
            InitializeComponent();
            VersionApp.Content = "Version actuelle de votre application:" + Info.AppV;
            checkUpdate();
        }

        private async void checkUpdate()
        {
            ServicePointManager.Expect100Continue = true;
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
            WebRequest request = WebRequest.Create(new Uri(VersionUpdate));
            request.Credentials = CredentialCache.DefaultCredentials;
            // The ini value is Base64 text, decoded with the default encoding and sent under a
            // header named like the ini key.
            string headerAccesToken = Encoding.Default.GetString(Convert.FromBase64String(IniFile.ReadIniString("YOUR_API_TOKEN", StringTable.GetString(84787840), string.Empty, string.Empty, string.Empty)));
            request.Headers.Add(StringTable.GetString(84787840), headerAccesToken);

            try
            {
                using (WebResponse response = await request.GetResponseAsync())
                using (Stream dataStream = response.GetResponseStream())
                using (var sr = new StreamReader(dataStream))
                {
                    string rep = await sr.ReadToEndAsync();

                    var Resultat = JObject.Parse(rep);

                    // An updateStatus of 0 means a newer version exists; a missing or non-numeric
                    // field throws into the catch below.
                    if (Convert.ToDouble(Resultat["updateStatus"].ToString()) == 0)
                    {
                        this.Dispatcher.Invoke(new Action(() =>
                        {

                            LinkUpdate = Resultat["appUrl"].ToString();

                            ResultTextBox.Text = Resultat["lastVersion"].ToString();

                            ActionButton.Content = Resultat["updateMessage"].ToString();

                            ActionButton.IsEnabled = true;

                        }));
                    }
                    else
                    {
                        this.Dispatcher.Invoke(new Action(() =>
                        {
                            ActionButton.Content = Resultat["updateMessage"].ToString();
                            ResultTextBox.Text = Resultat["lastVersion"].ToString();
                            ActionButton.Content = "Aucune mise à jour disponible";
                            ActionButton.IsEnabled = false;
                        }));
                    }
                }


            }
            catch (Exception ex)
            {
                // Network, parse and missing-field failures all end here, with the exception text
                // shown and the button disabled.
                ActionButton.Content = "Aucune mise à jour disponible";
                ResultTextBox.Text = "Aucune mise à jour disponible:" + ex.ToString();
                ActionButton.IsEnabled = false;
            }
        }

        private void Cancel(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        private void DownloadandRun(object sender, RoutedEventArgs e)
        {
            // Disabled so a second click cannot start another download; the completion handler
            // re-enables it.
            ActionButton.IsEnabled = false;

            DownloadFile();
        }

        private void DownloadFile()
        {
            // The upper bound is exclusive, so values run from 10000 to 999998; 48213 gives
            // UpdateGestionnaire48213.exe.
            int number = new Random().Next(10000, 999999);

            DownloadFileName = "UpdateGestionnaire" + Convert.ToString(number) + ".exe";

            WebClient req = new WebClient();

            req.Headers.Add(StringTable.GetString(84788977), StringTable.GetString(84788928));
            req.Headers.Add(StringTable.GetString(84793676), StringTable.GetString(84793683));
            req.Headers.Add(StringTable.GetString(84793635), StringTable.GetString(84793657));
            req.Headers.Add(StringTable.GetString(84793631), StringTable.GetString(84793845));
            req.Headers.Add(StringTable.GetString(84793805), StringTable.GetString(84793808));

            DownloadUrl = LinkUpdate;

            req.DownloadProgressChanged += new DownloadProgressChangedEventHandler(OnDownloadProgressChanged);
            req.DownloadFileCompleted += new AsyncCompletedEventHandler(OnDownloadFileCompleted);
            // Folder and file name are joined by plain concatenation.
            req.DownloadFileAsync(new Uri(DownloadUrl), IniFile.EnsureDataFolder() + DownloadFileName);
        }

        private void OnDownloadProgressChanged(object sender, DownloadProgressChangedEventArgs e)
        {
            ActionButton.Content = String.Format(StringTable.GetString(84793437), e.ProgressPercentage);
        }

        private void OnDownloadFileCompleted(object sender, AsyncCompletedEventArgs e)
        {
            ActionButton.IsEnabled = true;

            // On failure the application keeps running, so the re-enabled button allows a retry.
            if (e.Error != null)
            {
                System.Windows.Forms.MessageBox.Show(StringTable.GetString(84793386) + e.Error.Message);
                return;
            }

            ActionButton.Content = StringTable.GetString(84793349);

            // Launches the file from the path it was saved to, using a verb read from the table.
            Process.Start(new ProcessStartInfo
            {
                FileName = IniFile.EnsureDataFolder() + DownloadFileName
                ,
                Verb = StringTable.GetString(84793354)
            });

            // Ends this application once the downloaded file has been started.
            Application.Current.Shutdown();
        }
    }
}
