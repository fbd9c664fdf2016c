/*
 * A plain holder for one combo entry. Instances are created through Create and filled in by
 * PTHelper.CreatePTComboItem.
 */
using PTcmbloc.Entities.Interfaces;
using PTcmbloc.Properties;

namespace PTcmbloc.Entities
{
    internal class PTComboItem : IPTComboItem
    {
        private string imageName;
        private string displayName;
        private string code;

        #region IPTComboItem Members

        public static IPTComboItem Create()
        {
            return new PTComboItem();
        }

        /// <summary>
        /// Outside owner drawing, ComboBox shows an item's ToString text, so an entry appears as
        /// its display name, or as null if none was set.
        /// </summary>
        public override string ToString()
        {
            return DisplayName;
        }

        public string ImageName
        {
            get { return imageName; }
            set { imageName = value; }
        }

        public string DisplayName
        {
            get { return displayName; }
            set { displayName = value; }
        }

        public string Code
        {
            get { return code; }
            set { code = value; }
        }

        #endregion
    }
}
