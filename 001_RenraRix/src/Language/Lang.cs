using LorviVio;
using RenraRix.Data.Manager;

namespace RenraRix.Language
{
    internal static class Lang
    {
        /// <summary>
        /// The common texts: Forum from the common library's table, the others from the
        /// language file; a key with no text comes back as the key.
        /// </summary>
        public static string GetComm(string key)
        {
            string language = XPhoneManager.XLanguage.GetCurrentLanguage();
            if (key == "Forum")
            {
                return CommLanguage.Langs.get_langOnlineForum(language);
            }
            return XPhoneManager.XLanguage.GetLanguageValue(key) ?? key;
        }
    }
}
