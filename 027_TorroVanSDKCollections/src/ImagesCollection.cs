#region Using Directives

using TorroVan.Messages;
using TorroVan.SDK.ExceptionHandling;
using TorroVan.Types;
using TorroVan.Services;

using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
#endregion Using Directives

namespace TorroVan.SDK.Collections
{
    /// <summary>
    /// La Collection de Image pour l'administration, c'est a dire la collection gerant les images pour la customisation des GRID
    /// </summary>
    public class ImagesCollection : IContextCollection<MImage, MImage>, IDisposable
    {
        /// <summary>
        /// Container qui va chercher les images sur le serveur
        /// </summary>
        private Context connectionContext;
        private bool disposedValue;

        /// <summary>
        /// Container qui va chercher les valeurs de la collection
        /// </summary>
        private IList<MImage> values = null;

        /// <summary>
        /// Holds decoded images per name; entries are disposed in Flush and Dispose, so callers
        /// must not keep them past those calls.
        /// </summary>
        private readonly ConcurrentDictionary<string, Image> imageCache = new ConcurrentDictionary<string, Image>();

        private const string ioMutexPrefix = @"{E386BEFAC182434A89F911D0BD4B3771}";

        /// <summary>
        /// Récuperer un element de la collection
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public MImage this[string key]
        {
            get
            {
                MImage value;
                if (TryGetValue(key, out value))
                    return value;
                else
                    throw new ImageNotFoundException();
            }
        }

        /// <summary>
        /// Recuperer les valeurs de la collection
        /// </summary>
        public IList<MImage> Values
        {
            get
            {
                if (this.values == null)
                {
                    this.values = this.GetImages();
                }

                return this.values;
            }
        }

        /// <summary>
        /// Nombre d'Elements de la collection
        /// </summary>
        public int Count
        {
            get
            {
                return this.Values.Count();
            }
        }

        /// <summary>
        /// returns application path. Used to store images on the device
        /// </summary>
        private string DefaultImagesPath
        {
            get
            {
                return Path.Combine(this.connectionContext.ApplicationPath, "default");
            }
        }

        /// <summary>
        /// Constructeur de la collection
        /// </summary>
        /// <param name="ParentContext"></param>
        public ImagesCollection(Context ParentContext)
        {
            this.connectionContext = ParentContext;
        }

        /// <summary>
        /// Savoir si une image est dans la collection d'image
        /// </summary>
        /// <param name="Key"></param>
        /// <param name="value"></param>
        /// <returns></returns>
        public bool TryGetValue(MString Key, out MImage value)
        {
            // default value
            value = null;

            bool Result = false;
            try
            {
                // The service is fetched and discarded; a failure here is caught below and
                // reported as not found.
                this.connectionContext.ServiceFactory.GetService<IThemeService>();
                value = (from i in this.Values
                         where string.Compare(i.Name, Key.Value, false, CultureInfo.InvariantCulture) == 0
                         select i).FirstOrDefault();

                // A lookup that throws, for example when the server cannot be reached, reports
                // false rather than propagating.
                Result = true;
            }
            catch (Exception)
            {
                Result = false;
            }

            // The name comparison is case-sensitive, so "Logo.gif" and "logo.gif" are different
            // images.
            return Result && value != null;
        }

        /// <summary>
        /// Savoir si une image est dans la collection d'image
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public bool TryGetValue(string key, out MImage value)
        {
            MString mstr = new MString();
            mstr.Value = key;
            return this.TryGetValue(mstr, out value);
        }

        /// <summary>
        /// Permet de télécharger une image d'un serveur à partir d'un nom d'image.
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        private BinaryData DownloadImageFromRestApi(MString key)
        {
            return this.connectionContext.ServiceFactory.GetService<IThemeService>().DownloadImage(key);
        }

        /// <summary>
        /// Permet de télécharger une image d'un serveur à partir d'un nom d'image.
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        private BinaryData DownloadImageFromRestApi(string key)
        {
            MString mstr = new MString();
            mstr.Value = key;
            return this.DownloadImageFromRestApi(mstr);
        }

        /// <summary>
        /// Savoir si une image est pésente dans la collection d'image
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public bool ContainsKey(string key)
        {
            return this.Values.Any(v => string.Compare(v.Name, key, false, CultureInfo.InvariantCulture) == 0);
        }

        /// <summary>
        /// Ajouter une image dans la collection
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public bool Add(MImage value)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Modifier une image dans la collection
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public bool Update(MImage value)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Supprimer une image
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public bool Remove(string key)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Vider la collection
        /// </summary>
        public void Flush()
        {
            // Only the decoded cache is cleared; the server list in values stays.
            foreach (KeyValuePair<string, Image> value in this.imageCache)
            {
                value.Value.Dispose();
            }

            this.imageCache.Clear();
        }

        /// <summary>
        /// Retourne la liste des images du serveur
        /// </summary>
        /// <returns></returns>
        private IList<MImage> GetImages()
        {
            return this.connectionContext.ServiceFactory.GetService<IThemeService>().SearchImages();
        }

        private BinaryData GetDefaultImage(string name)
        {
            var data = new BinaryData();
            var defaultImgPath = this.GetDefaultImagePath(name);
            data.SetFromFile(defaultImgPath, false);
            return data;
        }

        private string GetDefaultImagePath(string name)
        {
            var defaultImgPath = Path.Combine(this.connectionContext.ApplicationPath, "default");

            // Any name containing "16", e.g. "x.16x16.gif", picks the 16-pixel fallback, all
            // others the 24-pixel one.
            if (name.Contains("16"))
            {
                defaultImgPath = Path.Combine(defaultImgPath, "default16.gif");
            }
            else
            {
                defaultImgPath = Path.Combine(defaultImgPath, "default24.gif");
            }

            if (!File.Exists(defaultImgPath))
            {
                throw new ImageNotFoundException();
            }

            return defaultImgPath;
        }

        /// <summary>
        /// Download an Image
        /// </summary>
        /// <param name="imageName">Name of the Image</param>
        /// <param name="imageDir">Directory Where The image will be Downloaded</param>
        /// <returns>An Image</returns>
        public Image DownloadImage(string imageName, string imageDir)
        {
            MImage imageObj = null;

            if (!TryGetValue(imageName, out imageObj))
            {
                throw new ImageNotFoundException();
            }

            return this.DownloadImage(imageObj, imageDir);
        }

        /// <summary>
        /// Download an Image
        /// </summary>
        /// <param name="imageDatas">The Image</param>
        /// <param name="imageDir">Directory Where The image will be Downloaded</param>
        /// <returns>An Image</returns>
        public Image DownloadImage(MImage imageDatas, string imageDir)
        {
            MImage imageObj = null;

            if (!TryGetValue(imageDatas.Name, out imageObj))
            {
                throw new ImageNotFoundException();
            }

            // Locks on the instance from the server list, so concurrent calls for the same name
            // serialize while different names proceed.
            lock (imageObj)
            {
                Image result;
                if (this.imageCache.TryGetValue(imageDatas.Name, out result))
                {
                    // A cache hit still rewrites the disk copy if its timestamp no longer matches
                    // the server.
                    this.SaveCachedImageToDisk(result, imageDatas, imageDir);

                    return result;
                }
                else
                {
                    // if the image was not in the cache, load it from the file system (and cache it)
                    using (var image = new Bitmap(this.GetImagePath(imageDatas, imageDir)))
                    {
                        var img = new Bitmap(image);

                        this.imageCache.TryAdd(imageDatas.Name, img);
                        return img;
                    }
                }
            }
        }

        /// <summary>
        /// Saves the image in the cache to the file system
        /// </summary>
        /// <param name="cachedImage"></param>
        /// <param name="imageDatas"></param>
        /// <param name="imageDir"></param>
        private void SaveCachedImageToDisk(Image cachedImage, MImage imageDatas, string imageDir)
        {
            string path = this.CombineImagePath(imageDir, imageDatas.Name);

            if (File.Exists(path))
            {
                var dt = File.GetLastWriteTimeUtc(path);
                // The file's write time mirrors the server's LastModified; any difference, newer
                // or older, marks the copy stale.
                if (DateTime.Compare(imageDatas.LastModified.ToUniversalTime(), dt) != 0)
                {
                    File.Delete(path);
                }
            }

            if (!File.Exists(path))
            {
                cachedImage.Save(path);
                File.SetLastWriteTimeUtc(path, imageDatas.LastModified.ToUniversalTime());
            }
        }

        /// <summary>
        /// Combines the image directory and the image name, making sure the result stays inside the directory
        /// </summary>
        private string CombineImagePath(string imageDir, string imageName)
        {
            string path = Path.Combine(imageDir, imageName);
            // An empty directory resolves against the current directory.
            string baseDir = Path.GetFullPath(string.IsNullOrEmpty(imageDir) ? "." : imageDir);
            // The trailing separator stops a sibling such as "imgs2" from passing the prefix test
            // for "imgs".
            if (!baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                baseDir += Path.DirectorySeparatorChar;
            }

            string fullPath = Path.GetFullPath(string.IsNullOrEmpty(imageDir) ? Path.Combine(".", imageName) : path);
            // Names containing ".." or rooted paths that escape the directory are rejected as not
            // found.
            if (!fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase))
            {
                throw new ImageNotFoundException();
            }

            return path;
        }

        /// <summary>
        /// Returns image path and download it if necessary
        /// </summary>
        /// <param name="imageName">Nom complet de l'image Ex: DEMO.ban.48x48x8.gif</param>
        public string GetImagePath(string imageName, string imageDir)
        {
            MImage imageObj = null;
            if (TryGetValue(imageName, out imageObj))
            {
                return this.GetImagePath(imageObj, imageDir);
            }

            throw new ImageNotFoundException();
        }

        /// <summary>
        /// Returns image path and download it if necessary
        /// </summary>
        /// <param name="imageObj">Object Image</param>
        public string GetImagePath(MImage imageObj, string imageDir)
        {
            MImage currentImage = null;
            if (!TryGetValue(imageObj.Name, out currentImage))
            {
                throw new ImageNotFoundException();
            }

            lock (currentImage)
            {
                string destPath = string.Empty;
                string path = this.CombineImagePath(imageDir, imageObj.Name);

                if (!string.IsNullOrEmpty(imageDir) && !Directory.Exists(imageDir))
                {
                    Directory.CreateDirectory(imageDir);
                }

                if (File.Exists(path))
                {
                    DateTime dt = File.GetLastWriteTimeUtc(path);
                    // Exact equality of timestamps is the freshness test, set by
                    // SetLastWriteTimeUtc after each download.
                    if (DateTime.Compare(imageObj.LastModified.ToUniversalTime(), dt) == 0)
                    {
                        destPath = path;
                    }
                    else
                    {
                        File.Delete(path);
                    }
                }

                // chemin non valable Download
                if (string.IsNullOrEmpty(destPath))
                {
                    // la valeur est différente de null
                    if (imageObj.Name != null)
                    {
                        // télécharge l'image de type BinaryData
                        BinaryData binaryData = this.DownloadImageFromRestApi(imageObj.Name);

                        // force la sauvegarde sur disque
                        try
                        {
                            // ecrit dans un fichier de l'OS
                            binaryData.CopyToUnmanagedFile(path);

                            // met a jour la date de dernier modif pour le cache
                            File.SetLastWriteTimeUtc(path, imageObj.LastModified.ToUniversalTime());
                        }
                        catch (IOException ioe)
                        {
                            // Another process may have written the file meanwhile; the error is
                            // ignored when the file now exists.
                            if (!File.Exists(path))
                            {
                                throw ioe;
                            }
                        }

                        // indique cette valeur comme le chemin absolu de l'image

                        destPath = path;
                    }
                    else
                    {
                        if (imageObj.Name.Contains("16"))
                            destPath = Path.Combine(this.DefaultImagesPath, "default16.gif");
                        else
                            destPath = Path.Combine(this.DefaultImagesPath, "default24.gif");
                    }
                }

                if (string.IsNullOrEmpty(destPath) || !File.Exists(destPath))
                {
                    throw new ImageNotFoundException();
                }

                // destPath is the downloaded file or, failing a name, the default image.
                return destPath;
            }
        }

        /// <summary>
        /// Releases the cached images
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposedValue)
            {
                if (disposing)
                {
                    foreach (KeyValuePair<string, Image> value in this.imageCache)
                    {
                        value.Value.Dispose();
                    }

                    this.imageCache.Clear();
                }

                this.disposedValue = true;
            }
        }

        /// <summary>
        /// This code added to correctly implement the disposable pattern.
        /// </summary>
        public void Dispose()
        {
            // Do not change this code. Put cleanup code in Dispose(bool disposing) above.
            Dispose(true);
        }
    }
}
