/*
 * Hands out images by name from one shared instance, created on first access to Instance, and
 * keeps each image it loads in an ImageList so later requests for the same name are answered from
 * that list. A numeric lookup becomes the name "_" followed by the index. If the resources hold
 * nothing under a name, a blank 16x16 bitmap is cached in its place.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace Studio.View.Module.General.TLV
{
    public class IconHelper
    {
        /// <summary>
        /// The constructor is private, so the shared Instance is the only object of this class.
        /// </summary>
        private IconHelper()
        {
        }

        #region Private Constants

        /// <summary>
        /// Format for numeric lookups: GetImage(5) asks for "_5".
        /// </summary>
        private const string ResourceImageFormat = "_{0}";

        #endregion

        #region Static properties

        public static IconHelper Instance
        {
            get
            {
                return mInstance ?? (mInstance = new IconHelper());
            }
        }

        #endregion

        public Size DefaultImageSize
        {
            get
            {
                // Reports the ImageList's ImageSize, which this class never sets.
                return mLoadedImageList.ImageSize;
            }
        }

        public Image GetImage(int index)
        {
            return GetImageResource(String.Format(ResourceImageFormat, index));
        }

        public Image GetImage(string imageName)
        {
            return GetImageResource(imageName);
        }

        private Image GetImageResource(string imageName)
        {
            //First try internal list. If the icon has already been loaded a position already exist in our ImageList
            if (mLoadedImageList.Images.ContainsKey(imageName))
            {
                return mLoadedImageList.Images[imageName];
            }

            // Icon has never been requested. Trying to get it from resource
            var image = (Image)Properties.Resources.ResourceManager.GetObject(imageName) ?? new Bitmap(16, 16);
            // The blank fallback is cached too, so a missing name does not reach the resources
            // again.
            mLoadedImageList.Images.Add(imageName, image);
            // Returns the entry as stored in the list, not the local image.
            return mLoadedImageList.Images[imageName];
        }

        #region Private Variables

        private static IconHelper mInstance;

        private ImageList mLoadedImageList = new ImageList();

        #endregion
    }
}
