using CSF.MultiLanguage;

namespace DORTAVEL
{
    /// <summary>The user interface texts of the chosen language (Resource\&lt;language&gt;\*.xml).</summary>
    public class SystemResource
    {
        private readonly MultiLanguageProvider oProvider;

        public SystemResource(string sLanguage)
        {
            oProvider = LanguageFactory.CreateLanguageProvider(LanguageFactory.CreateXmlFileSource(sLanguage), sLanguage);
        }

        /// <summary>The text of a section's key, or null when the language has none.</summary>
        public string GetString(string sSection, string sKey)
        {
            return oProvider.GetText(sSection, sKey);
        }

        /// <summary>A number from 0 to 99 in Chinese numerals: 一, 十, 十一, 二十一; bFormal gives 壹, 拾, 拾壹.</summary>
        public string GetNumToC(int mNumber, bool bFormal)
        {
            string sDigits = bFormal ? "零壹貳參肆伍陸柒捌玖" : "零一二三四五六七八九";
            string sTen = bFormal ? "拾" : "十";
            if (mNumber < 10)
                return sDigits[mNumber].ToString();
            int mTens = mNumber / 10, mOnes = mNumber % 10;
            return (mTens > 1 ? sDigits[mTens].ToString() : "") + sTen + (mOnes > 0 ? sDigits[mOnes].ToString() : "");
        }
    }
}
