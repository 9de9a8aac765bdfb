// Stand-in for the licence library (interop.nailitewrapper): it always answers not licensed and
// expired, and its prompt blocks nothing. No setting makes the product licensed.
namespace interop.nailitewrapper
{
    public interface INAILiteWrapper
    {
        void IsSpamKillerLicensed(ref short status, ref short expired);
        void PromptUser();
    }

    public class CNAILiteWrapperClass : INAILiteWrapper
    {
        public void IsSpamKillerLicensed(ref short status, ref short expired)
        {
            status = 1;
            expired = 1;
        }

        public void PromptUser() => System.Console.Error.WriteLine("SpamKiller ESB is not licensed.");
    }
}
