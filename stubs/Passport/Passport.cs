// Stand-in for the sign-in service: no account can be signed in here, so the passport is always
// expired and has no e-mail; the account, message and trial-reminder windows only
// say so on standard error.
namespace Zenvitor.CommUtilities.Passport
{
    public class Passport
    {
        public static Passport Instance { get; } = new Passport();

        public bool IsExpired
        {
            get { return true; }
        }

        public string UserEmail
        {
            get { return string.Empty; }
        }

        /// <summary>
        /// What the last window said.
        /// </summary>
        public string LastShown { get; private set; }

        private void Show(string text)
        {
            LastShown = text;
            System.Console.Error.WriteLine("Passport: " + text);
        }

        public void DisplayPassportAccount()
        {
            Show("Account center: the sign-in service is not available.");
        }

        public void DisplayPassportMessage()
        {
            Show("Message center: no messages.");
        }

        public void DisplayPassportTrialReminder(int trialDaysLeft)
        {
            Show(string.Format("Trial: {0} day(s) left.", trialDaysLeft));
        }
    }
}
