/*
 * Helpers shared by PTComboBox: finding items by code, building PTComboItem instances and loading
 * the embedded country list. The searches look only at PTComboItem entries and compare codes
 * exactly, so callers must pass codes in the case they were stored.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using PTcmbloc.Entities;
using PTcmbloc.Entities.Interfaces;

namespace PTcmbloc
{
    internal static class PTHelper
    {
        /// <summary>
        /// Returns true if any PTComboItem already has exactly this code; items of other types are
        /// ignored.
        /// </summary>
        internal static bool IsDuplicateTheCode(ComboBox.ObjectCollection cbitems, String countrycode)
        {
            foreach (object it in cbitems)
            {
                if (it is PTComboItem && ((IPTComboItem) it).Code == countrycode)
                {
                    return true;
                }
            }
            return false;
        }

        internal static IPTComboItem CreatePTComboItem(String displayname, String imagename, String code)
        {
            IPTComboItem item = PTComboItem.Create();
            item.DisplayName = displayname;
            item.ImageName = imagename;
            item.Code = code;
            return item;
        }

        internal static Dictionary<string, string> GetCountriesNames()
        {
            var dic = new Dictionary<string, string>();
            Assembly myAssembly = Assembly.GetExecutingAssembly();
            // If the embedded resource is missing, the method throws before any reading starts.
            Stream myStream = myAssembly.GetManifestResourceStream("PTcmbloc.countries.txt");
            if (myStream == null)
            {
                throw new ApplicationException("Countries resources were not found");
            }

            var tr = new StreamReader(myStream);
            var sep = new[] {';'};
            try
            {
                while (tr.Peek() >= 0)
                {                    
                    string line = tr.ReadLine();
                    // Lines of three characters or fewer are skipped.
                    if (line.Length <= 3) continue;
                    // Each line is split at its first ';'. The second part becomes the key and the
                    // first part the value, so callers look up by the text after the separator.
                    var contents = line.Split(sep, 2);
                    dic.Add(contents[1], contents[0]);
                }
                return dic;
            }
            catch (Exception e)
            {
                // A read error, a line with no ';', or a repeated key (Dictionary.Add throws) all
                // end up here and are rethrown as ApplicationException with the original message.
                throw new ApplicationException(string.Format("Error reading country resource file: {0}", e.Message));
            }
            finally
            {
                tr.Dispose();
            }
        }

        internal static int GetCountryIndex(ComboBox.ObjectCollection cbitems, String countrycode)
        {
            for (int i = 0; i < cbitems.Count; i++)
            {
                if (cbitems[i] is PTComboItem && ((IPTComboItem) cbitems[i]).Code == countrycode)
                {
                    // Returns the position just after the country, which is where PTAddSubregion
                    // inserts the subregion; throws if the country is not in the list.
                    return i + 1;
                }
            }
            throw new ApplicationException("Subregion can not be inserted. Country was not found!");
        }
    }
}
