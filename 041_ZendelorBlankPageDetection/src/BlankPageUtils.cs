namespace Zendelor.BlankPageDetection
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.InteropServices;
    using System.Xml.Serialization;

    /// <summary>
    /// Utilities working with disparate blank page lists
    /// </summary>
    [ComVisible(false)]
    public class BlankPageUtils
    {
        ////////////////////////////////////////////////////////////////////////
        // Interface
        ////////////////////////////////////////////////////////////////////////

        // Reindex image part list and blank page parameter to individal ids from 1 .... count
        public static void ReindexBlankPages(BlankPagesPar blankPagesPar, BlankPageImages blankPageImages)
        {
            List<BlankPagePar> blankPageParList = blankPagesPar.blankPageParList;
            List<BlankPageImage> blankPageImageList = blankPageImages.blankImageList;

            // Invalidate all images without a matching blank page definition first
            foreach (BlankPageImage p in blankPageImageList)
            {
                // Is there a existing BlankPagePar for this BlankPageImage (supposed to be always after commits...)
                int idx = blankPagesPar.IndexOf(p.id);

                // Invalidate/"Delete"
                if (idx < 0)
                {
                    p.id = -1;
                    p.deleted = true;
                }
            }
            
            int count = blankPageParList.Count;

            // Verify that the number of nondeleted images is equal to number of parameters
            // (this need to be true because appropriate commits have been forced since reindexing can fail otherwise)
            int nondeleted = blankPageImages.NondeletedImages();
            if (nondeleted != count)
            {
                throw new Exception("The number of images (" + nondeleted + ") does not fit the number of blank page definitions (" + count + ").");
            }

            // Look up all image indices by the old ids before any id is changed
            int[] imageIdx = new int[count];
            for (int ii = 0; ii < count; ++ii)
            {
                imageIdx[ii] = blankPageImages.IndexOf(blankPageParList[ii].id);
            }

            // Reindex the sets
            int id = 1;
            for (int ii = 0; ii < count; ++ii)
            {
                // Change id. Do we have to figure out the index?
                BlankPagePar p = blankPageParList[ii];

                int idx = imageIdx[ii];

                p.id = id;

                // Change the other set as well
                if (idx >= 0)
                {
                    blankPageImageList[idx].id = id;
                }

                ++id;
            }
        }

        // Create a new blank page id for the given BlankPagePar and BlankPageImages
        public static int NewId(BlankPagesPar blankPagesPar, BlankPageImages blankPageImages)
        {
            // Default value if empty
            int id = 1;

            // Be check if there already is a last id / last BlankPagePar entry
            int count = blankPagesPar.blankPageParList.Count;
            if (count > 0)
            {
                // Get last id
                BlankPagePar bpp = blankPagesPar.blankPageParList[count - 1];
                id = bpp.id;
                ++id;
            }


            // Ensure that the id is unique
            while ((blankPagesPar.IndexOf(id) >= 0) || (blankPageImages.IndexOf(id) >= 0))
            {
                ++id;
            }

            // Note: We in general can not guarantee that we in all cases get unique id in
            // all parts of the GUI without updating the lists everywhere (which we don't promise yet)

            return id;
        }
    }
}
