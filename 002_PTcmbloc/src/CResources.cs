/*
 * Loads images by name, case-insensitively, from the entry assembly's ".Resources" resource set.
 * PTComboBox creates one of these for each item it draws, to fetch flag images.
 */
using System.Drawing;
using System.Globalization;
using System.Resources;
using System.Reflection;

namespace PTcmbloc
{
    internal class CResources
    {
        private readonly ResourceManager m_imagenes;

        public CResources()
        {
            m_imagenes = new ResourceManager(Assembly.GetEntryAssembly().GetName().Name + ".Resources", Assembly.GetEntryAssembly());
            m_imagenes.IgnoreCase = true;
        }

        public Image GetImage(string imagename)
        {
            // Returns null when no resource has that name; the cast throws if the object found is
            // not an Image.
            return (Image)m_imagenes.GetObject(imagename, CultureInfo.InvariantCulture);
        }
    }
}
