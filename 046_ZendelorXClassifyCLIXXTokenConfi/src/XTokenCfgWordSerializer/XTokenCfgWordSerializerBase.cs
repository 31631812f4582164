/*
 * Makes serializers for the word configuration type build a fresh BaseReader or BaseWriter, nested
 * in XTokenCfgWordSerializer, on each read or write.
 */
using Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWord;
using System.CodeDom.Compiler;
using System.Xml.Schema;
using System.Xml.Serialization;
namespace Zendelor.XClassify.CLIX.XTokenConfig.XTokenCfgWordSerializer
{
	internal abstract class XTokenCfgWordSerializerBase : XmlSerializer
	{
		protected override XmlSerializationReader CreateReader()
		{
			return new XTokenCfgWordSerializer.BaseReader();
		}

		protected override XmlSerializationWriter CreateWriter()
		{
			return new XTokenCfgWordSerializer.BaseWriter();
		}
	}
}
