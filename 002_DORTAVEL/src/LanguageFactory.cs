/*
 * Builds localisation objects: an XML file source from a per-language folder under the
 * application's Resource directory, and a provider over any package source set to the requested
 * language, rethrowing failures as plain exceptions with the inner message.
 */
using System;
using CSF.MultiLanguage;
using System.IO;


namespace DORTAVEL
{
    public class LanguageFactory
    {

        public static CSF.MultiLanguage.XmlFileSource CreateXmlFileSource(string CurrentLanguage)
        {
            // For language "en" this yields BaseDirectory\Resource\en\.
            string xmlFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, @"Resource\"+ CurrentLanguage);
            // Checked first so a missing language reports the folder path.
            if(!Directory.Exists(xmlFolder)) throw new Exception("Lost Folder：" + xmlFolder);
            try
            {
                return new XmlFileSource(xmlFolder, ".xml");
            }
            catch(Exception ex)
            {
                throw new Exception("Fail to Load [XmlFileSource]："+ex.Message);
            }
        }


        public static CSF.MultiLanguage.MultiLanguageProvider CreateLanguageProvider(CSF.MultiLanguage.ILanguagePackageSource LanguageSource,string CurrentLanguage)
        {
            try
            {
                MultiLanguageProvider provider = new MultiLanguageProvider(LanguageSource);
                provider.SetCurrentLanguage(CurrentLanguage);
                return provider;
            }
            catch(Exception ex)
            {
                throw new Exception("Fail to Set [MultiLanguageProvider]：" + ex.Message);
            }
        }

    }


}
