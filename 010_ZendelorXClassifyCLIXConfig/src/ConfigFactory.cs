/*
 * Converts six configuration and result types to and from XML, either as a string or as a file:
 * match result, match configuration, cluster configuration, voting result, custom rule and token
 * match information. For each type, FromXmlString and FromXmlFile hand a reader to that type's own
 * serializer and cast the object it returns. ToXmlString and ToXmlFile serialize into a writer.
 * Most types also get a Create method that builds a default instance and runs its
 * MakeSchemaCompliant step. The two voting result writers first set a flag on every nested
 * covariance before serializing.
 */
namespace Zendelor.XClassify.CLIX.Config
{
	/// <summary>
	/// Static methods only. Each call builds its own serializer and reader or writer, so calls
	/// share no state and can run in any order.
	/// </summary>
	public class ConfigFactory
	{
		/// <summary>
		/// MakeSchemaCompliant runs on the constructed object before the caller sees it, and the
		/// constructor has already set ResultClassId to -1.
		/// </summary>
		public static Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult CreateMatchResult()
		{
			Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult result = new Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult();
			result.MakeSchemaCompliant();
			return result;
		}

		/// <summary>
		/// The string is parsed as one complete XML document. The cast is needed because
		/// Deserialize returns a plain object.
		/// </summary>
		public static Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult MatchResultFromXmlString(string matchResultString)
		{
			System.IO.StringReader reader = new System.IO.StringReader(matchResultString);
			Zendelor.XClassify.CLIX.Config.MatchResultSerializer.MatchResultSerializer ser = new Zendelor.XClassify.CLIX.Config.MatchResultSerializer.MatchResultSerializer();
			return (Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult)ser.Deserialize(reader);
		}

		public static string MatchResultToXmlString(Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult MatchResult)
		{
			// StringWriter collects the text in memory, and ToString still returns it after Close,
			// which is why the result is read only after closing.
			System.IO.StringWriter writer = new System.IO.StringWriter();
			Zendelor.XClassify.CLIX.Config.MatchResultSerializer.MatchResultSerializer ser = new Zendelor.XClassify.CLIX.Config.MatchResultSerializer.MatchResultSerializer();
			ser.Serialize(writer, MatchResult);
			writer.Close();
			return writer.ToString();
		}

		public static Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult MatchResultFromXmlFile(string filePath)
		{
			// StreamReader opens the file for reading and detects its encoding from a byte order
			// mark, defaulting to UTF-8.
			System.IO.StreamReader reader = new System.IO.StreamReader(filePath);
			Zendelor.XClassify.CLIX.Config.MatchResultSerializer.MatchResultSerializer ser = new Zendelor.XClassify.CLIX.Config.MatchResultSerializer.MatchResultSerializer();
			Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult result = (Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult)ser.Deserialize(reader);
			// Releases the file handle once the object has been read, so the same path can then be
			// written by the matching ToXmlFile method.
			reader.Close();
			return result;
		}

		public static void MatchResultToXmlFile(Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult MatchResult, string filePath)
		{
			// StreamWriter creates the file, or overwrites an existing one, and writes UTF-8.
			System.IO.StreamWriter writer = new System.IO.StreamWriter(filePath);
			Zendelor.XClassify.CLIX.Config.MatchResultSerializer.MatchResultSerializer ser = new Zendelor.XClassify.CLIX.Config.MatchResultSerializer.MatchResultSerializer();
			ser.Serialize(writer, MatchResult);
			// Close flushes the writer's buffer; without it the end of the document might never
			// reach the file.
			writer.Close();
		}

		/// <summary>
		/// The MatchCfg helpers repeat the MatchResult ones with the MatchCfg type and its own
		/// serializer, so a change to one group usually belongs in each.
		/// </summary>
		public static Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg CreateMatchCfg()
		{
			Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg result = new Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg();
			result.MakeSchemaCompliant();
			return result;
		}

		public static Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg MatchCfgFromXmlString(string matchCfgString)
		{
            System.IO.StringReader reader = new System.IO.StringReader(matchCfgString);
			Zendelor.XClassify.CLIX.Config.MatchCfgSerializer.MatchCfgSerializer ser = new Zendelor.XClassify.CLIX.Config.MatchCfgSerializer.MatchCfgSerializer();
			return (Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg)ser.Deserialize(reader);
		}

		public static string MatchCfgToXmlString(Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg matchCfg)
		{
			System.IO.StringWriter writer = new System.IO.StringWriter();
			Zendelor.XClassify.CLIX.Config.MatchCfgSerializer.MatchCfgSerializer ser = new Zendelor.XClassify.CLIX.Config.MatchCfgSerializer.MatchCfgSerializer();
			ser.Serialize(writer, matchCfg);
			writer.Close();
			return writer.ToString();
		}

		public static Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg MatchCfgFromXmlFile(string filePath)
		{
			System.IO.StreamReader reader = new System.IO.StreamReader(filePath);
			Zendelor.XClassify.CLIX.Config.MatchCfgSerializer.MatchCfgSerializer ser = new Zendelor.XClassify.CLIX.Config.MatchCfgSerializer.MatchCfgSerializer();
			Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg result = (Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg)ser.Deserialize(reader);
			reader.Close();
			return result;
		}

		public static void MatchCfgToXmlFile(Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg matchCfg, string filePath)
		{
			System.IO.StreamWriter writer = new System.IO.StreamWriter(filePath);
			Zendelor.XClassify.CLIX.Config.MatchCfgSerializer.MatchCfgSerializer ser = new Zendelor.XClassify.CLIX.Config.MatchCfgSerializer.MatchCfgSerializer();
			ser.Serialize(writer, matchCfg);
			writer.Close();
		}

		public static Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg CreateClusterCfg()
		{
			// The ClusterCfg parameterless constructor sets ClassUsage false, ClusterMinSize 2,
			// MaxClusterCount 5000 and MaxPages 4, each marked specified. This therefore returns a
			// fully populated configuration.
			Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg result = new Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg();
			result.MakeSchemaCompliant();
			return result;
		}

		public static Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg ClusterCfgFromXmlString(string clusterCfgString)
		{
			System.IO.StringReader reader = new System.IO.StringReader(clusterCfgString);
			Zendelor.XClassify.CLIX.Config.ClusterCfgSerializer.ClusterCfgSerializer ser = new Zendelor.XClassify.CLIX.Config.ClusterCfgSerializer.ClusterCfgSerializer();
			return (Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg)ser.Deserialize(reader);
		}

		public static string ClusterCfgToXmlString(Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg clusterCfg)
		{
			System.IO.StringWriter writer = new System.IO.StringWriter();
			Zendelor.XClassify.CLIX.Config.ClusterCfgSerializer.ClusterCfgSerializer ser = new Zendelor.XClassify.CLIX.Config.ClusterCfgSerializer.ClusterCfgSerializer();
			// Every ClusterCfg built by its constructors arrives here with all four Specified
			// flags true.
			ser.Serialize(writer, clusterCfg);
			writer.Close();
			return writer.ToString();
		}

		public static Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg ClusterCfgFromXmlFile(string filePath)
		{
			// A missing file makes the StreamReader constructor throw FileNotFoundException before
			// any parsing starts.
			System.IO.StreamReader reader = new System.IO.StreamReader(filePath);
			Zendelor.XClassify.CLIX.Config.ClusterCfgSerializer.ClusterCfgSerializer ser = new Zendelor.XClassify.CLIX.Config.ClusterCfgSerializer.ClusterCfgSerializer();
			Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg result = (Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg)ser.Deserialize(reader);
			reader.Close();
			return result;
		}

		/// <summary>
		/// The directory of filePath must already exist, because StreamWriter does not create it.
		/// </summary>
		public static void ClusterCfgToXmlFile(Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg clusterCfg, string filePath)
		{
			System.IO.StreamWriter writer = new System.IO.StreamWriter(filePath);
			Zendelor.XClassify.CLIX.Config.ClusterCfgSerializer.ClusterCfgSerializer ser = new Zendelor.XClassify.CLIX.Config.ClusterCfgSerializer.ClusterCfgSerializer();
			ser.Serialize(writer, clusterCfg);
			writer.Close();
		}

		public static Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult CreateVotingResult()
		{
			Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult result = new Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult();
			result.MakeSchemaCompliant();
			return result;
		}

		public static Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult VotingResultFromXmlString(string votingResultString)
		{
			System.IO.StringReader reader = new System.IO.StringReader(votingResultString);
			Zendelor.XClassify.CLIX.Config.VotingResultSerializer.VotingResultSerializer ser = new Zendelor.XClassify.CLIX.Config.VotingResultSerializer.VotingResultSerializer();
			return (Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult)ser.Deserialize(reader);
		}

		public static string VotingResultToXmlString(Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult votingResult)
		{
			// Walks every classifier, each of its classes and each class's covariances, setting
			// each covariance's value flag so that every covariance value is marked for output,
			// however it was set. The flags stay set on the caller's object after the call
			// returns.
			foreach (VotingResult.Classifier classifier in votingResult.ClassifierCollection)
			{
				foreach (VotingResult.Class class_ in classifier.ClassCollection)
				{
					foreach (VotingResult.Covariance covariance in class_.CovarianceCollection)
					{
						covariance.__ValueSpecified = true;
					}
				}
			}

			// Serialization comes after the loop, so the flags set above are already in place when
			// the object is written.
			System.IO.StringWriter writer = new System.IO.StringWriter();
			Zendelor.XClassify.CLIX.Config.VotingResultSerializer.VotingResultSerializer ser = new Zendelor.XClassify.CLIX.Config.VotingResultSerializer.VotingResultSerializer();

			ser.Serialize(writer, votingResult);
			writer.Close();
			return writer.ToString();
		}

		public static Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult VotingResultFromXmlFile(string filePath)
		{
			// Reading applies no covariance flag pass; only the two voting result writers do.
			System.IO.StreamReader reader = new System.IO.StreamReader(filePath);
			Zendelor.XClassify.CLIX.Config.VotingResultSerializer.VotingResultSerializer ser = new Zendelor.XClassify.CLIX.Config.VotingResultSerializer.VotingResultSerializer();
			Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult result = (Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult)ser.Deserialize(reader);
			reader.Close();
			return result;
		}

		public static void VotingResultToXmlFile(Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult votingResult, string filePath)
		{
			// Repeats the flag pass of VotingResultToXmlString so file output matches string
			// output. A null votingResult throws NullReferenceException here, before the file is
			// opened or created.
			foreach (VotingResult.Classifier classifier in votingResult.ClassifierCollection)
			{
				foreach (VotingResult.Class class_ in classifier.ClassCollection)
				{
					foreach (VotingResult.Covariance covariance in class_.CovarianceCollection)
					{
						covariance.__ValueSpecified = true;
					}
				}
			}

			System.IO.StreamWriter writer = new System.IO.StreamWriter(filePath);
			Zendelor.XClassify.CLIX.Config.VotingResultSerializer.VotingResultSerializer ser = new Zendelor.XClassify.CLIX.Config.VotingResultSerializer.VotingResultSerializer();
			ser.Serialize(writer, votingResult);
			writer.Close();
		}

		public static Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule CreateCustomRule()
		{
			Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule result = new Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule();
			result.MakeSchemaCompliant();
			return result;
		}

		public static Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule CustomRuleFromXmlString(string customRuleString)
		{
			System.IO.StringReader reader = new System.IO.StringReader(customRuleString);
			// The serializer namespace is CustomRulesSerializer, while the serializer class is
			// CustomRuleSerializer and the result type is CustomRule.
			Zendelor.XClassify.CLIX.Config.CustomRulesSerializer.CustomRuleSerializer ser = new Zendelor.XClassify.CLIX.Config.CustomRulesSerializer.CustomRuleSerializer();
			return (Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule)ser.Deserialize(reader);
		}

		public static string CustomRuleToXmlString(Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule customRule)
		{
			System.IO.StringWriter writer = new System.IO.StringWriter();
			Zendelor.XClassify.CLIX.Config.CustomRulesSerializer.CustomRuleSerializer ser = new Zendelor.XClassify.CLIX.Config.CustomRulesSerializer.CustomRuleSerializer();
			ser.Serialize(writer, customRule);
			writer.Close();
			return writer.ToString();
		}

		public static Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule CustomRuleFromXmlFile(string filePath)
		{
			System.IO.StreamReader reader = new System.IO.StreamReader(filePath);
			Zendelor.XClassify.CLIX.Config.CustomRulesSerializer.CustomRuleSerializer ser = new Zendelor.XClassify.CLIX.Config.CustomRulesSerializer.CustomRuleSerializer();
			Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule result = (Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule)ser.Deserialize(reader);
			reader.Close();
			return result;
		}

		public static void CustomRuleToXmlFile(Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule customRule, string filePath)
		{
			System.IO.StreamWriter writer = new System.IO.StreamWriter(filePath);
			Zendelor.XClassify.CLIX.Config.CustomRulesSerializer.CustomRuleSerializer ser = new Zendelor.XClassify.CLIX.Config.CustomRulesSerializer.CustomRuleSerializer();
			ser.Serialize(writer, customRule);
			writer.Close();
		}

		/// <summary>
		/// xmlString must contain a whole TokenMatchInfo document. The result is cast from the
		/// object that Deserialize returns.
		/// </summary>
		public static Zendelor.XClassify.CLIX.Config.TokenMatchInfo.TokenMatchInfo TokenMatchInfoFromXmlString(string xmlString)
		{
			System.IO.StringReader reader = new System.IO.StringReader(xmlString);
			Zendelor.XClassify.CLIX.Config.TokenMatchInfoSerializer.TokenMatchInfoSerializer ser = new Zendelor.XClassify.CLIX.Config.TokenMatchInfoSerializer.TokenMatchInfoSerializer();
			return (Zendelor.XClassify.CLIX.Config.TokenMatchInfo.TokenMatchInfo)ser.Deserialize(reader);
		}

		public static string TokenMatchInfoToXmlString(Zendelor.XClassify.CLIX.Config.TokenMatchInfo.TokenMatchInfo tokenMatchInfo)
		{
			System.IO.StringWriter writer = new System.IO.StringWriter();
			Zendelor.XClassify.CLIX.Config.TokenMatchInfoSerializer.TokenMatchInfoSerializer ser = new Zendelor.XClassify.CLIX.Config.TokenMatchInfoSerializer.TokenMatchInfoSerializer();
			ser.Serialize(writer, tokenMatchInfo);
			writer.Close();
			return writer.ToString();
		}

		public static Zendelor.XClassify.CLIX.Config.TokenMatchInfo.TokenMatchInfo TokenMatchInfoFromXmlFile(string filePath)
		{
			System.IO.StreamReader reader = new System.IO.StreamReader(filePath);
			Zendelor.XClassify.CLIX.Config.TokenMatchInfoSerializer.TokenMatchInfoSerializer ser = new Zendelor.XClassify.CLIX.Config.TokenMatchInfoSerializer.TokenMatchInfoSerializer();
			Zendelor.XClassify.CLIX.Config.TokenMatchInfo.TokenMatchInfo result = (Zendelor.XClassify.CLIX.Config.TokenMatchInfo.TokenMatchInfo)ser.Deserialize(reader);
			reader.Close();
			return result;
		}

		public static void TokenMatchInfoToXmlFile(Zendelor.XClassify.CLIX.Config.TokenMatchInfo.TokenMatchInfo tokenMatchInfo, string filePath)
		{
			// The file is created or emptied here, before any XML is produced, so a failure inside
			// Serialize leaves it empty or partly written.
			System.IO.StreamWriter writer = new System.IO.StreamWriter(filePath);
			Zendelor.XClassify.CLIX.Config.TokenMatchInfoSerializer.TokenMatchInfoSerializer ser = new Zendelor.XClassify.CLIX.Config.TokenMatchInfoSerializer.TokenMatchInfoSerializer();
			ser.Serialize(writer, tokenMatchInfo);
			writer.Close();
		}
	}
}
