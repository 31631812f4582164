/*
 * Numbers each kind of run that progress reports name, covering import, counting, free-text
 * reading, training, evaluation and Fprt passes, with zero meaning undefined.
 */
using System;

namespace Zendelor.XClassify.CLIX
{
	/// <summary>
	/// Enum for Run ID for use with IProgress interface
	/// </summary>
	public enum ProgressRunId
	{
		/// <summary>
		/// not defined
		/// </summary>
		None = 0,

		eImport = 1,
		/// <summary>
		/// Values, not listing order, identify each run: Enum.GetValues returns classes (2), docs
		/// (3) and pages (4) in ascending value order.
		/// </summary>
		eCountPages = 4,
		eCountDocs = 3,
		eCountClasses = 2,
		eReadFreeText = 5,
		eTrainVoter = 6,
		eTrainFprt = 7,
		eTrainBayes = 8,
		eTrainWordSet = 9,
		eTrainRocchio = 10,
		eTrainIndicator = 11,
		eEvalVoter = 12,
		eEvalFprt = 13,
		eEvalBayes = 14,
		eEvalWordSet = 15,
		eEvalRocchio = 16,
		eEvalIndicator = 17,
		eGenFuzzyWords = 18,
		eEvalXtoken = 19,
		eEvalLayouts = 20,
		eEvalPageGeomXtokens = 21,
		eEvalLayoutXtokens = 22,
		eEvalWordXtokens = 23,
		eEvalRexpXtokens = 24,
		eEvalUsrXtokens = 25,
		eFprtInit = 26,
		eFprtOptimise = 27,
		eFprtRecalc = 28,
		eFprtRedistribute = 29,
		eEvalDatabaseXtokens = 30,
		eEvalBarcodeXtokens = 31
	}
}
