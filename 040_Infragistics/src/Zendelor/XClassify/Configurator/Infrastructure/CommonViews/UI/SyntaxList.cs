/*
 * Holds a list of strings and one color as public fields, with no behaviour.
 */
using System.Collections.Generic;
using System.Drawing;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.UI
{
    public class SyntaxList
    {
        public List<string> m_rgList = new List<string>();
        public Color m_color;
    }
}
