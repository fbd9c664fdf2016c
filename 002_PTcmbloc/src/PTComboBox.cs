/*
 * A ComboBox that owner-draws country entries as a flag image plus a name, with subregion entries
 * indented beneath their country. PTAdd and PTAddSubregion build PTComboItem objects through
 * PTHelper, taking names from RegionInfo or from the embedded country list. OnDrawItem then loads
 * each flag through CResources on every paint. After the container constructor or PTClear, the
 * list begins with the "**" entry. Items are identified by their Code, which PTGetSelectedCode
 * returns and PTSetSelected matches.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using PTcmbloc.Entities;
using PTcmbloc.Entities.Interfaces;
using PTcmbloc.Properties;

namespace PTcmbloc
{
    [ToolboxBitmap(typeof(ComboBox))]
    public class PTComboBox : ComboBox
    {
        /// <summary>
        /// Vertical offset of the flag inside an item. It stays 0 unless the control is more than
        /// one pixel taller than Resources.xx.
        /// </summary>
        private readonly int _topmargin;
        private IContainer components;
        /// <summary>
        /// Fallback names keyed by upper-case code, used when RegionInfo rejects a code. The
        /// parameterless constructor leaves it empty.
        /// </summary>
        private readonly IDictionary<string, string> _missingCountriesDic = new Dictionary<string, string>();
        /// <summary>
        /// Horizontal space reserved for the flag before the text. The container constructor
        /// replaces the 10 with the image width plus 2.
        /// </summary>
        private readonly int _imagenWidth = 10;
        private int _indentFixedpixel = 5;

        /// <summary>
        /// Only sets up the components container. DrawMode stays at the ComboBox default, no
        /// fallback names are loaded and no "**" entry is added.
        /// </summary>
        public PTComboBox()
        {
            InitializeComponent();
        }

        public PTComboBox(IContainer container)
        {
            container.Add(this);

            InitializeComponent();
            // OwnerDrawFixed makes the control call OnDrawItem for every item, and that is where
            // the flags are drawn.
            DrawMode = DrawMode.OwnerDrawFixed;
            _missingCountriesDic = PTHelper.GetCountriesNames();
            _imagenWidth = Resources.xx.Width + 2;
            var spareHeight = this.Bounds.Height - Resources.xx.Height;
            if (spareHeight > 1)
            {
                // Example: a control 21 pixels high with an 11 pixel image leaves 10 spare pixels,
                // giving a margin of 2.
                _topmargin = spareHeight / 4;
            }
            //add default value
            PTAdd("**");
            SelectedIndex = 0;
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            e.DrawBackground();
            e.DrawFocusRectangle();
            var brush = new SolidBrush(e.ForeColor);
            //if i'm at the top combobx, my index is -1.
            if (e.Index < 0)
            {
                //if im at the top combobx, display my current item string.
                e.Graphics.DrawString(Text, e.Font, brush, e.Bounds.Left, e.Bounds.Top);
                brush.Dispose();
                base.OnDrawItem(e);
                return;
            }

            // This is an exact type check: objects added to Items directly, not through PTAdd, go
            // to the plain-text branch below.
            if (Items[e.Index].GetType() == typeof(PTComboItem))
            {
                var cmbi = (IPTComboItem)Items[e.Index];
                if (cmbi.ImageName != string.Empty)
                {
                    var resourceImages = new CResources();
                    // A missing resource falls back to Resources.xx.
                    var flag = resourceImages.GetImage(cmbi.ImageName) ?? Resources.xx;

                    // In the drop-down list, flags are drawn only for two-letter codes, which
                    // covers countries and "**"; subregion codes such as "es.ca" get none. The
                    // edit area shows the flag for any item.
                    if ((e.State & DrawItemState.ComboBoxEdit) != DrawItemState.ComboBoxEdit & (cmbi.Code.Length != 2))
                    {
                        flag.Dispose();
                        flag = null; //Not Draw Image
                    }                    
                    if (flag != null)
                    {
                        e.Graphics.DrawImage(flag, e.Bounds.Left + 1, e.Bounds.Top + _topmargin);
                        flag.Dispose();
                    }
                }
                // In the drop-down, subregions are shifted a further _indentFixedpixel to the
                // right so they look nested under their country. For example, with a 16 pixel
                // image the offset is 18 + 5 = 23 pixels.
                if (cmbi.Code.Length == 2 | (e.State & DrawItemState.ComboBoxEdit) == DrawItemState.ComboBoxEdit)
                {
                    e.Graphics.DrawString(cmbi.DisplayName, Font, brush, e.Bounds.Left + _imagenWidth, e.Bounds.Top);
                }
                else
                {
                    e.Graphics.DrawString(cmbi.DisplayName, Font, brush, e.Bounds.Left + (_imagenWidth + _indentFixedpixel), e.Bounds.Top);
                }
            }
            else
            {
                e.Graphics.DrawString(Items[e.Index].ToString(), e.Font, brush, e.Bounds.Left + _imagenWidth, e.Bounds.Top);
            }

            brush.Dispose();
            base.OnDrawItem(e);
        }

        public void PTAdd(string countrycode)
        {
            // Codes are stored in lower case, so the duplicate check and later lookups match
            // whatever case the caller uses.
            countrycode = countrycode.ToLowerInvariant();
            // The duplicate check runs before any validation, so adding "**" a second time also
            // throws.
            if (PTHelper.IsDuplicateTheCode(Items, countrycode))
            {
                throw new ApplicationException("Duplicate Value");
            }
            //default list item no data
            if (countrycode == "**")
            {
                Items.Add(PTHelper.CreatePTComboItem("Random Location", "flag_random", countrycode));
                return;
            }

            // Any code other than "**" must be exactly two characters long.
            if (countrycode.Length != 2)
            {
                throw new ApplicationException("Invalid length contry code");
            }

            var countryName = string.Empty;
            try
            {
                // RegionInfo throws for codes it does not know. The catch then tries the embedded
                // list and throws only when the code is in neither.
                var regionInfo = new System.Globalization.RegionInfo(countrycode);
                countryName = regionInfo.DisplayName;
                var cti = PTHelper.CreatePTComboItem(countryName, "flag_" + countrycode, countrycode);
                Items.Add(cti);
            }
            catch (Exception)
            {
                if (!_missingCountriesDic.TryGetValue(countrycode.ToUpperInvariant(), out countryName))
                {
                    throw new ApplicationException("Country code not Found");
                }
                var cti = PTHelper.CreatePTComboItem(countryName, "flag_" + countrycode, countrycode);
                Items.Add(cti);                
            }                        
        }

        public void PTAddSubregion(string subregioncode, string subregionstring)
        {
            // The part before the first '.' is the country code; a code with no '.' is rejected.
            var splitcode = subregioncode.Split('.');
            if (subregioncode.IndexOf('.') < 0) throw new ApplicationException("subregioncode missing char '.'");

            // Unlike PTAdd, this check compares the code as given, without lower-casing it.
            if (PTHelper.IsDuplicateTheCode(Items, subregioncode))
            {
                throw new ApplicationException("Duplicate Value");
            }
            //first country
            var countryCode = splitcode[0].ToLowerInvariant();
            if (!PTHelper.IsDuplicateTheCode(Items, countryCode))
            {
                // Adds the parent country first if it is absent; PTAdd throws if that part is not
                // a valid country code.
                PTAdd(countryCode); //add subcat for unexisting country
            }
            //add subcat
            var cti = PTHelper.CreatePTComboItem(subregionstring, "flag_" + countryCode, subregioncode);

            // The entry is inserted directly after its country, so each new subregion appears
            // above the subregions added earlier for the same country.
            int index = PTHelper.GetCountryIndex(Items, countryCode);
            Items.Insert(index, cti);
        }

        /// <summary>
        /// Returns the selected entry's Code. It returns the raw Text instead when nothing is
        /// selected or the selection is not a PTComboItem.
        /// </summary>
        public string PTGetSelectedCode()
        {
            //verify if combobox has only raw item text
            if (SelectedIndex >= 0 && Items[SelectedIndex] is PTComboItem)
            {
                return ((IPTComboItem)Items[SelectedIndex]).Code;
            }
            return Text;
        }

        public void PTClear()
        {
            Items.Clear();
            //add default value
            PTAdd("**");
            SelectedIndex = 0;
        }

        /// <summary>
        /// Matches Code exactly and case-sensitively, and country codes are stored in lower case.
        /// Every item must implement IPTComboItem, because the loop casts each one. If nothing
        /// matches, the selection is left unchanged.
        /// </summary>
        public void PTSetSelected(string code)
        {
            int i = 0;
            foreach (IPTComboItem item in Items)
            {
                if (item.Code == code)
                {
                    SelectedIndex = i;
                    return;
                }
                i++;
            }
        }
        /// <summary>
        /// Reads the embedded list again on every call and looks the code up in upper case. Codes
        /// not in the list return "Unknown".
        /// </summary>
        public string Code2Country(string code)
        {
            var countriesDict = PTHelper.GetCountriesNames();
            string ret;
            if (!countriesDict.TryGetValue(code.ToUpperInvariant(), out ret))
            {
                return "Unknown";
            }
            return ret;  
        }

        #region Dispose

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
        }

        #endregion
    }
}
