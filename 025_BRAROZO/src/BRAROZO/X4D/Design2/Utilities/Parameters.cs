namespace BRAROZO.X4D.Design2.Utilities
{
    /// <summary>
    /// A list of parameters that can be used to set up specified pre-processing actions.
    /// </summary>
    public class Parameters
    {
        /// <summary>
        /// All members are static, so instances carry no state. The non-const fields can be changed
        /// at runtime and affect every caller in the process.
        /// </summary>
        public Parameters()
        {
        }

        /// <summary>
        /// Set the lower bound.
        /// </summary>
        public static double BOUND_LOWER = 0.9;
        /// <summary>
        ///  Set the middle bound.
        /// </summary>
        public static double BOUND_MID = 1;
        /// <summary>
        /// Set the upper bound.
        /// </summary>
        public static double BOUND_UPPER = 1.1;

        /// <summary>
        /// Set the minimal distance combination.
        /// </summary>
        public static double MIN_DIST_COMBINATION = 400;
        /// <summary>
        /// Percent match of documents
        /// </summary>
        public static double MIN_PERCENT_DOCUMENTS_MATCH = 0.5;
        /// <summary>
        /// the confidence threshold.
        /// </summary>
        public static double THRESHOLD_CONFIDENCE = 0.05;
        /// <summary>
        /// Set the text threshold comparison.
        /// </summary>
        public static double THRESHOLD_TEXT_COMPARISON = 0.8;
        /// <summary>
        /// Set the display line length.
        /// </summary>
        public static int DISPLAY_LINE_LENGTH = 25;
        /// <summary>
        /// Set the line offset.
        /// </summary>
        public static int LINE_OFFSET = 5;
        /// <summary>
        /// Max iteration trys.
        /// </summary>
        public static int MAX_ITERATION_RETRY = 2;
        /// <summary>
        /// Reference horizontal resolution.
        /// </summary>
        public const int REFERENCE_DPI_X = 300;
        /// <summary>
        /// Reference vertical resolution.
        /// </summary>
        public const int REFERENCE_DPI_Y = 300;
        /// <summary>
        /// Max iteration trys.
        /// </summary>
        public static int MAX_ITERATIONS = 5;
        /// <summary>
        /// Max dimension of line allow to be kept.
        /// </summary>
        public static int MAX_LINE_THICKNESS = 20;
        /// <summary>
        /// Max number of pixel to remove in "Despeckle" Function.
        /// </summary>
        public static int MAX_NUMBER_PIXEL_NOISE_REMOVAL = 25;
        /// <summary>
        /// Min distance between anchors and image boudary
        /// </summary>
        public static int MIN_ANCHOR_DISTANCE_TO_IMAGE_BOUNDARY = 15;
        /// <summary>
        /// Set the minimal line length.
        /// </summary>
        public static int MIN_LINE_LENGTH = 25;
        /// <summary>
        /// Set the minimal text length.
        /// </summary>
        public static int MIN_TEXT_LENGTH = 5;
        /// <summary>
        /// Set the offset of the background.
        /// </summary>
        public static int OFFSET_BACKGROUND = 5;
        /// <summary>
        /// Set the threshold distance combination.
        /// </summary>
        public static int THRESHOLD_DIST_COMBINATION = 10;
        /// <summary>
        /// Set the threshold distance.
        /// </summary>
        public static int THRESHOLD_DISTANCE = 50;
        /// <summary>
        /// Set the offset.
        /// </summary>
        public static int THRESHOLD_OFFSET = 15;
    }
}
