// The parts of the configurator's project model (the classification universe) that the common views call;
// the project assembly is in no folder, so they are written here from their callers.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using Zendelor.XClassify.CLIX.Config;
using Zendelor.XClassify.CLIX.Config.MatchResult;

namespace Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities
{
    /// <summary>A classification project: its folder, its classes and classifiers, its documents and their match results.</summary>
    public class Universe
    {
        public enum XTokenInternalType { }

        public Universe(string folder) { Folder = folder; }

        public string Folder { get; }
        public ClixProject CLIX { get; } = new ClixProject();
        /// <summary>Document id to image path.</summary>
        public Dictionary<int, string> Documents { get; } = new Dictionary<int, string>();
        /// <summary>XToken type ids that the document image view shows.</summary>
        public List<int> XTokenTypesForViz { get; } = new List<int>();

        public List<int> GetXTokenTypesForVizOnDocImage() => new List<int>(XTokenTypesForViz);

        public string GetClassName(int classId) => CLIX.Classes.TryGetValue(classId, out var n) ? n : "Class " + classId;

        /// <summary>Where the classifier's result for an image is kept: Results/&lt;image name&gt;.MatchResult.xml in the project folder.</summary>
        public string GetMatchResultPath(string imagePath)
            => Path.Combine(Folder, "Results", Path.GetFileNameWithoutExtension(imagePath) + ".MatchResult.xml");
    }

    public class ClixProject
    {
        public Dictionary<int, string> Classes { get; } = new Dictionary<int, string>();
        public Dictionary<int, ClassifierInfo> Classifiers { get; } = new Dictionary<int, ClassifierInfo>();
    }

    public class ClassifierInfo
    {
        public ClassifierInfo(string name, string colorName) { Name = name; ColorName = colorName; }
        public string Name { get; }
        public string ColorName { get; }
    }

    public class ImageInfo { }
    public class SearchResultItem { }

    public static class ArgumentGuard
    {
        /// <summary>A class name is also a folder and an identifier name: a letter or underscore, then letters, digits and underscores.</summary>
        public static bool IsClassNameValid(string name) => name != null && Regex.IsMatch(name, @"^[\p{L}_][\p{L}\p{Nd}_]*$");
    }
}

namespace Zendelor.XClassify.Configurator.XClassifyProject.Mappers
{
    using Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities;

    public static class ProjectMapper
    {
        public static string ClassifierDisplayName(ClixProject clix, int classifierId)
            => clix.Classifiers.TryGetValue(classifierId, out var c) ? c.Name : "Classifier " + classifierId;

        public static string ClassifierColorName(ClixProject clix, int classifierId)
            => clix.Classifiers.TryGetValue(classifierId, out var c) ? c.ColorName : "Gray";
    }

    public static class MatchResultMapper
    {
        /// <summary>The stored result of an image; null if there is none or, unless told to ignore it, if the image is newer than the result.</summary>
        public static MatchResult MatchResultFromImage(Universe project, string imagePath, bool ignoreResultTimeStamp)
        {
            string path = project.GetMatchResultPath(imagePath);
            if (!File.Exists(path)) return null;
            if (!ignoreResultTimeStamp && File.Exists(imagePath) && File.GetLastWriteTimeUtc(imagePath) > File.GetLastWriteTimeUtc(path))
                return null;
            return ConfigFactory.MatchResultFromXmlFile(path);
        }

        public static MatchResult MatchResultFromUniverseDocument(Universe project, int docId)
            => project.Documents.TryGetValue(docId, out var image) ? MatchResultFromImage(project, image, true) : null;
    }
}
