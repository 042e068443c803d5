using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;

namespace CSF.MultiLanguage
{
    /// <summary>Where language packages come from: texts by language, section and key.</summary>
    public interface ILanguagePackageSource
    {
        /// <summary>The texts of one language, keyed "section/key"; null when the source has none for it.</summary>
        Dictionary<string, string> GetPackage(string sLanguage);
    }

    /// <summary>
    /// Language packages in the XML files of one folder:
    /// &lt;Language name="zh-tw"&gt;&lt;Section name="FORM_Login"&gt;&lt;Text key="BTN_OK"&gt;確定&lt;/Text&gt;...
    /// </summary>
    public class XmlFileSource : ILanguagePackageSource
    {
        private readonly Dictionary<string, Dictionary<string, string>> packages = new Dictionary<string, Dictionary<string, string>>(StringComparer.OrdinalIgnoreCase);

        public XmlFileSource(string sFolder, string sExtension)
        {
            foreach (string sFile in Directory.GetFiles(sFolder, "*" + sExtension))
            {
                XmlDocument doc = new XmlDocument();
                doc.Load(sFile);
                string sLanguage = doc.DocumentElement.GetAttribute("name");
                Dictionary<string, string> package;
                if (!packages.TryGetValue(sLanguage, out package))
                    packages[sLanguage] = package = new Dictionary<string, string>();
                foreach (XmlElement section in doc.DocumentElement.SelectNodes("Section"))
                    foreach (XmlElement text in section.SelectNodes("Text"))
                        package[section.GetAttribute("name") + "/" + text.GetAttribute("key")] = text.InnerText;
            }
        }

        public Dictionary<string, string> GetPackage(string sLanguage)
        {
            Dictionary<string, string> package;
            return packages.TryGetValue(sLanguage, out package) ? package : null;
        }
    }

    public class MultiLanguageProvider
    {
        private readonly ILanguagePackageSource source;
        private Dictionary<string, string> current = new Dictionary<string, string>();

        public MultiLanguageProvider(ILanguagePackageSource oSource)
        {
            source = oSource;
        }

        /// <summary>Switches to a language the source holds; throws when it holds none for it.</summary>
        public void SetCurrentLanguage(string sLanguage)
        {
            Dictionary<string, string> package = source.GetPackage(sLanguage);
            if (package == null)
                throw new Exception("No language package for " + sLanguage);
            current = package;
        }

        /// <summary>The text of a section's key in the current language, or null.</summary>
        public string GetText(string sSection, string sKey)
        {
            string sText;
            return current.TryGetValue(sSection + "/" + sKey, out sText) ? sText : null;
        }
    }
}
