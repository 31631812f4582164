using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;


using System.Runtime.InteropServices;
using System.Diagnostics;



using Zendelor.DraneLioUserControl.DGraphics;

namespace Zendelor.DraneLioUserControl.BusinessEntities
{
    /// <summary>
    /// This class represent a single page of a document. 
    /// The system will hold as much object as the pages any docukment contains
    /// </summary>
    public class XPage
    {
        private const String Package = "XPage";
  


        /// <summary>
        /// OutputDebugString sends text to an attached debugger, so the safeTrace output appears
        /// only when something is listening for it.
        /// </summary>
        [DllImport("kernel32.dll")]
        static extern void OutputDebugString(string lpOutputString);

        private System.Drawing.Image _image = null;             // The image itself
        private System.Drawing.Bitmap _rotatedImage = null;     // Manual rotated image.

        /// <summary>
        /// When this is set, PageImage returns _rotatedImage even if ShowOriginalImage is true, so
        /// a manual rotation outranks the original view.
        /// </summary>
        private bool _manuellRotatedImageExists = false;        // Indicate a manual rotation operation
        private bool _showOriginalImage = false;

      
        /// <summary>
        /// This is the frame index for multi-page images; every path that reads _image first
        /// selects this frame. Clear sets it to -1.
        /// </summary>
        private int _index;                                     // which page related to this instance


        /// <summary>
        /// Zero means no automatic rotation. Any other value makes ResetImage and
        /// RotateImageIfNeeded build _rotatedImage from the selected frame.
        /// </summary>
        private float _rotationAngle = 0;                       // Store the angle a document is suppose to turned
 



        /// <summary>
        /// Manage rectangles and Annotations. 
        /// The key hold the name, which represent the rectangle purpose.
        /// However, the name is globaly defined.
        /// </summary>
        private Dictionary<string, DRectangleList> _rectagnlesCustomList = new Dictionary<string, DRectangleList>();
        /// <summary>
        /// Lists are keyed by name, so each name can appear only once per page.
        /// AddCustomAnnotationList throws on a duplicate name.
        /// </summary>
        private Dictionary<string, AnnotationList> _annotationsCustomList = new Dictionary<string, AnnotationList>();

        /// <summary>
        /// The private constructor makes every page get built with an image and an index.
        /// </summary>
        private XPage()
            : base()
        {

        }
        
        /// <summary>
        /// Initialize the oblect
        /// </summary>
        /// <param name="image">The image lied on it</param>
        /// <param name="pageIndex">Hold the index of the page related to the image</param>
        public XPage(System.Drawing.Image image, int pageIndex)
        {
            // The image is stored by reference and not cloned. Clear drops this reference without
            // disposing it, so the caller keeps ownership of the original image.
            _image = image;
            _index = pageIndex;
        }
 

        /// <summary>
        /// This function clears all resources hold on the object and correct all fields in order to use it again
        /// </summary>
        public void Clear()
        {
            ////////////////////////////////
            // Clear image objects
            ////////////////////////////////

            if (_rotatedImage != null)
            {
                // The rotated bitmap is always created by this class, so it is disposed here. The
                // original _image is only released by reference.
                _rotatedImage.Dispose();
                _rotatedImage = null;
            }

            _image = null;


            ////////////////////////////////
            // Clear annotations objects
            ////////////////////////////////


            foreach (AnnotationList list in _annotationsCustomList.Values)
            {
                // Locked lists are kept alive for their other holders, but they still leave this
                // page's dictionary below.
                if (list.Lock == false)
                {
                    list.Clear();
                    list.Dispose();
                }
            }
            // The dictionary is emptied even for locked lists, so the page drops its references to
            // them either way.
            _annotationsCustomList.Clear();



            ////////////////////////////////
            // Clear rectangles objects
            ////////////////////////////////

            foreach (DRectangleList list in _rectagnlesCustomList.Values)
            {
                if (list.Lock == false)
                {
                    list.Clear();
                    list.Dispose();
                }
            }
            _rectagnlesCustomList.Clear();





            ////////////////////////////////
            // Refresh editable fields
            ////////////////////////////////

            _manuellRotatedImageExists = false;
            _showOriginalImage = false;
            // An index of -1 marks a cleared page. The frame has to be set again through a new
            // page before images are read.
            _index = -1;
            _rotationAngle = 0;
        }


        /// <summary>
        /// Get all Annotations where the point belongs.
        /// This function ignore the Annotation.Orientation value
        /// </summary>
        /// <param name="point">This point works as a tag</param>
        /// <returns>All related annotations. Even from mutiple lists.</returns>
        public List<Annotation> GetAnnotationsFromPoint(PointF point)
        {
            // Matches from every named list are added to this one result, in the dictionary's
            // enumeration order.
            List<Annotation> retAnnList = new List<Annotation>();

            foreach (AnnotationList annList in _annotationsCustomList.Values)
                annList.GetAnnotationsFromPoint(point, ref retAnnList);

            return retAnnList;
        }

 

        /// <summary>
        /// This function reset the image ownig the document page. 
        /// If the document is rotated the rotated image will be deleted.
        /// </summary>
        public void ResetImage()
        {
            // This re-applies the current view mode. It throws away any manual rotation and
            // rebuilds the automatic one.
            ResetImage(_showOriginalImage);     
        }

        /// <summary>
        /// This function reset the image ownig the document page. 
        /// If the document is rotated the rotated image will be deleted.
        /// </summary>
        public void ResetImage(bool showOriginalImage)
        {

            // The old rotated bitmap is disposed first, so callers must not keep using an image
            // they got earlier from PageImage.
            if (_rotatedImage != null)   // Delete exists manuell rotated image
            {
                _rotatedImage.Dispose();
                _rotatedImage = null;
            }

            // In original mode no rotated copy is built, and PageImage then falls back to the
            // selected frame of _image.
            if (!showOriginalImage && _rotationAngle != 0)    // Rotate if needed 
            {
                // The frame is selected before rotating, so the rotation starts from this page of
                // a multi-page image.
                _image.SelectActiveFrame(FrameDimension.Page, _index);
                _rotatedImage = Tools.RotateImage(_image, _rotationAngle);
            }

            _showOriginalImage = showOriginalImage;
            // Any manual rotation is gone at this point, so automatic priority applies again.
            _manuellRotatedImageExists = false;
         
        }


        private void safeTrace(String source)
        {
            OutputDebugString("DraneLioUserControl.BusinessEntities::XPage::" + source + Environment.NewLine);
        }

        private void safeTrace(String source, String message)
        {
            OutputDebugString("DraneLioUserControl.BusinessEntities::XPage::" + source + ": " + message + Environment.NewLine);
        }

        /// <summary>
        /// Access to the image
        /// </summary>
        public System.Drawing.Image PageImage
        {
            get
            {
                try
                {
                    // The order of lookup is: manual rotation, then automatic rotation unless the
                    // original is requested, then the original frame.
                    if (_manuellRotatedImageExists)    // Priority to manualy rotated image
                    {


                        return _rotatedImage;
                    }

                    if (_rotatedImage != null && _showOriginalImage == false)  // Show rotated image if any
                    {



                        return _rotatedImage;
                    }

                    if (_image == null)
                        return null;

                    // The active frame is shared state on the image object, so every read selects
                    // this page's frame again before returning it.
                    _image.SelectActiveFrame(FrameDimension.Page, _index);

                    return _image;
                }
                catch (Exception e)
                {
                    // Exceptions are turned into null, so callers see a missing image and not an
                    // exception.
                    safeTrace("Image::get: got exception " + e.ToString());
                    return null;
                }
            }
            // The setter replaces only the original. An existing _rotatedImage stays in place and
            // still takes priority in the getter.
            set { _image = value; }
        }


        /// <summary>
        /// Whether the original image is shown instead of the rotated one
        /// </summary>
        public bool ShowOriginalImage
        {
            get { return _showOriginalImage; }
            set { _showOriginalImage = value; }
        }

        /// <summary>
        /// This function rotates the image 90° from right to left.
        /// That operation is overide every "on the fly" rotation, which is done by the system.
        /// </summary>
        public void RotateImageManually()
        {
            if (_rotatedImage != null)
            {
                // Recently rotated image, rotates the current image
                _rotatedImage = Tools.RotateImage(_rotatedImage, 90);
            }
            else if (_image != null)
            {
                // First page rotation

                _image.SelectActiveFrame(FrameDimension.Page, _index);

                // The existing comment says this zero-angle call acts as a clone, so the 90 degree
                // step works on a separate bitmap and not on the shared multi-frame image.
                _rotatedImage = Tools.RotateImage(_image, 0);   // Need this function call, due to provide a special clone operation
                _rotatedImage = Tools.RotateImage(_rotatedImage, 90);
            }

            _manuellRotatedImageExists = true;
        }

        /// <summary>
        /// Rotate the image "on the fly" by the given angle.
        /// Normaly, this value will be set by the process module. 
        /// </summary>
        public void RotateImageIfNeeded()
        {
            // Only the first call builds the rotated image. Later calls keep the cached bitmap
            // until ResetImage or Clear removes it.
            if (_image != null && _rotationAngle != 0 && _showOriginalImage == false && _rotatedImage == null)     // rotated image never, should be previous rotated, and still hold on pointer, doesn't turn it again
            {
                _image.SelectActiveFrame(FrameDimension.Page, _index);

                if (_rotationAngle == 90)
                {
                    // PageImage returns the selected frame of _image here, because _rotatedImage
                    // is null and the original is not requested.
                    _rotatedImage = Tools.RotateImage(this.PageImage, 0);

                    _rotatedImage = Tools.RotateImage(_rotatedImage, _rotationAngle);
                }
                else
                {
                    _rotatedImage = Tools.RotateImage(this.PageImage, _rotationAngle);
                }
            }
        }

        /// <summary>
        /// Get the angle value of the rotated image.
        /// That operation is overide every "on the fly" rotation, which is done by the system.
        /// </summary>
        public float AutoRotationAngle
        {
            get { return _rotationAngle; }
            set { _rotationAngle = value; }
        }

        /// <summary>
        /// Read only
        /// </summary>
        public int Index
        {
            get { return _index; }
        }


        /// <summary>
        /// Return the width value on image, exists
        /// </summary>
        public int Width
        {
            get
            {
                // The size follows the rotated image when one exists. After a 90 degree turn,
                // Width and Height are swapped compared to the original.
                if (_rotatedImage != null)
                    return _rotatedImage.Width;

                if (_image != null)
                    return _image.Width;

                // Zero means the page has no image at all.
                return 0;
            }
        }

        /// <summary>
        /// Return the height value on image, exists
        /// </summary>
        public int Height
        {
            get
            {
                if (_rotatedImage != null)
                    return _rotatedImage.Height;

                if (_image != null)
                    return _image.Height;

                return 0;
            }
        }

        private void myLog(String function, String msg)
        {
            Trace.WriteLine(Package + function + " " + msg);
        }

        /// <summary>
        /// Get the rectangle list from globaly defined name
        /// </summary>
        /// <param name="name">Name of the list you want to access. If it's not exists and "if_create" is "true", new one will be generated and added</param>
        /// <param name="create">If "true" and the name is not exists a new list will generatet</param>
        /// <returns>The reuqested rectangle list. If "if_create" is "false" and the key is not available, "null" will be returned.</returns>
        public DRectangleList GetCustomRectangleList(string name, bool create)
        {
            // If create is true, a missing name adds an empty list that keeps this name from then
            // on.
            if (_rectagnlesCustomList.ContainsKey(name))
                return _rectagnlesCustomList[name];

            if (create)
            {
                DRectangleList newCustomList = new DRectangleList(name);
                _rectagnlesCustomList.Add(name, newCustomList);
                return newCustomList;
            }

            return null;
        }

  
        /// <summary>
        /// Get the rectangle list from globaly defined name
        /// </summary>
        /// <param name="name">Name of the list you want to access.</param>
        /// <returns>The reuqested rectangle list.</returns>
        public DRectangleList GetCustomRectangleList(string name)
        {
            // This overload throws instead of returning null, for callers that expect the list to
            // exist.
            if (_rectagnlesCustomList.ContainsKey(name) == false)
                throw new Exception("RectangleList " + name +" not exists");


            return _rectagnlesCustomList[name];
        }

        /// <summary>
        /// This function retrieve a list with the names of all annotation lists
        /// </summary>
        /// <returns></returns>
        public String[] GetCustomAnnotationLists()
        {
            // This returns null rather than an empty array when there are no lists, so callers
            // must check for null.
            if (_annotationsCustomList.Count == 0)
                return null;

            String[] nameArray = new string[_annotationsCustomList.Count];
            _annotationsCustomList.Keys.CopyTo(nameArray, 0);

            return nameArray;
        }

        /// <summary>
        /// Get an array with all exist rectangles
        /// </summary>
        /// <returns></returns>
        public String[] GetCustomRectangleLists()
        {
            // This also returns null, not an empty array, when the page holds no rectangle lists.
            if (_rectagnlesCustomList.Count == 0)
                return null;

            String[] nameArray = new string[_rectagnlesCustomList.Count];
            _rectagnlesCustomList.Keys.CopyTo(nameArray, 0);

            return nameArray;
        }

        /// <summary>
        /// Ownership of annList moves to the page. Clear will dispose it unless it is locked.
        /// </summary>
        public void AddCustomAnnotationList(String name, AnnotationList annList)
        {
            if (_annotationsCustomList.ContainsKey(name))
                throw new Exception("Annotation list " + name + " already exist");

            _annotationsCustomList.Add(name, annList);

        }

        /// <summary>
        /// Get annotation list from the given name. If it's not exist AND parameter CREATE is false, NULL will be return
        /// </summary>
        /// <param name="name"></param>
        /// <param name="create"></param>
        /// <returns></returns>
        public AnnotationList GetCustomAnnotationList(String name, bool create)
        {
            if (_annotationsCustomList.ContainsKey(name))
                return _annotationsCustomList[name];

            if (create)
            {
                AnnotationList newList = new AnnotationList(name);
                _annotationsCustomList.Add(name, newList);
                return newList;
            }

            return null;
        }



        /// <summary>
        /// This function delete an existing annotation from given name.
        /// We also need to release all resources
        /// </summary>
        /// <param name="name">The name of the anntation</param>
        public void DeleteAnnotationList(String name)
        {
            // Through this overload, a missing name throws before anything is disposed or removed.
            AnnotationList annList = GetCustomAnnotationList(name);

            annList.Dispose();

            _annotationsCustomList.Remove(name);
        }

        /// <summary>
        /// Search and give information whether an ANN with given name exists, or not
        /// </summary>
        /// <param name="name">The name of the annotation searching for</param>
        /// <returns>"True" if exists otherwise "False"</returns>
        public bool IsAnnotationListExists(String name)
        {
            return _annotationsCustomList.ContainsKey(name);
        }


        /// <summary>
        /// Get an exists AnnotatinList, or throw an exception
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public AnnotationList GetCustomAnnotationList(String name)
        {
            if (_annotationsCustomList.ContainsKey(name) == false)
                throw new Exception("AnnotationList " + name + " not exists");


            return _annotationsCustomList[name];
        }




    }
}
