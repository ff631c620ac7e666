using System.Collections.Generic;
using System.Drawing;
using OpenGL;

namespace OpenGLFont
{
    /// <summary>
    /// A GDI+ font drawn as GL geometry: display lists of the glyph outlines in em units (the em
    /// square is 1 high), built 256 characters at a time when a rendering context is current. In
    /// feedback mode Print writes a text record for the exporters instead of the glyphs.
    /// </summary>
    public class FontGeneric
    {
        private const float Deviation = 0.005f;

        private Font _gdiFont;
        private int _index;
        private Dictionary<int, OutlineData> _polygons = new Dictionary<int, OutlineData>();
        private Dictionary<int, OutlineData> _outlines = new Dictionary<int, OutlineData>();
        private HashSet<int> _requiredPages = new HashSet<int>();
        private List<string> _strings = new List<string>();
        private Dictionary<string, int> _stringIndices = new Dictionary<string, int>();

        internal FontGeneric(Font font, int index)
        {
            _gdiFont = font;
            _index = index;
            _requiredPages.Add(0);
        }

        public Font GdiFont
        {
            get { return _gdiFont; }
        }

        /// <summary>
        /// Low quality draws the filled glyphs only, without their smoothed outlines.
        /// </summary>
        public bool LowQuality { get; set; }

        /// <summary>
        /// Builds the characters again in the current rendering context, e.g. after a new context
        /// replaced the one that held the lists.
        /// </summary>
        public void ReBuildFont()
        {
            _requiredPages.UnionWith(_polygons.Keys);
            _polygons.Clear();
            _outlines.Clear();
            InitRequiredCharacters();
        }

        /// <summary>
        /// Builds the characters that were asked for and not yet built. Lists can't be made while
        /// another list is being compiled, so this runs between frames; without a current context
        /// they stay asked for.
        /// </summary>
        public void InitRequiredCharacters()
        {
            foreach (int page in new List<int>(_requiredPages))
            {
                OutlineData polygons = OglOther.useFontOutlines(_gdiFont, (uint)(page * 256), 256, Deviation, false);
                if (polygons == null)
                {
                    return;
                }
                _polygons[page] = polygons;
                _outlines[page] = OglOther.useFontOutlines(_gdiFont, (uint)(page * 256), 256, Deviation, true);
                _requiredPages.Remove(page);
            }
        }

        private OutlineData Page(Dictionary<int, OutlineData> pages, char character)
        {
            OutlineData page;
            if (!pages.TryGetValue(character >> 8, out page))
            {
                _requiredPages.Add(character >> 8);
            }
            return page;
        }

        /// <summary>
        /// Width of the text in em units; characters not built yet count 0.
        /// </summary>
        public double ExtentX(string text)
        {
            double width = 0;
            foreach (char character in text)
            {
                OutlineData page = Page(_polygons, character);
                if (page != null)
                {
                    width += page.CharacterWidths[character & 255];
                }
            }
            return width;
        }

        /// <summary>
        /// Height of the tallest character of the text in em units.
        /// </summary>
        public double ExtentY(string text)
        {
            double height = 0;
            foreach (char character in text)
            {
                OutlineData page = Page(_polygons, character);
                if (page != null && page.CharacterHeights[character & 255] > height)
                {
                    height = page.CharacterHeights[character & 255];
                }
            }
            return height;
        }

        public string getString(int index)
        {
            return _strings[index];
        }

        /// <summary>
        /// Draws the text about the current origin: alignX -1, 0, 1 puts the origin at its left
        /// end, centre or right end, and alignY -1, 0, 1 at its baseline, middle or top (ExtentY
        /// high). forceHighQuality draws the smoothed outlines even when LowQuality is set.
        /// In feedback mode it writes instead the record that the exporters read: pass-throughs of
        /// 2, alignX, the font number and the string number, a line from the bottom of the text
        /// line at the origin's x up through one line height, then the string number again.
        /// </summary>
        public void Print(string text, int alignX, int alignY, bool forceHighQuality = false)
        {
            double x = -(alignX + 1) * ExtentX(text) / 2;
            double y = -(alignY + 1) * ExtentY(text) / 2;
            int[] renderMode = new int[1];
            GL.GLGetIntegerv(GL.gl_RENDER_MODE, renderMode);
            if (renderMode[0] == GL.gl_FEEDBACK)
            {
                int stringIndex;
                if (!_stringIndices.TryGetValue(text, out stringIndex))
                {
                    stringIndex = _strings.Count;
                    _strings.Add(text);
                    _stringIndices.Add(text, stringIndex);
                }
                FontFamily family = _gdiFont.FontFamily;
                double emHeight = family.GetEmHeight(_gdiFont.Style);
                double bottom = y - family.GetCellDescent(_gdiFont.Style) / emHeight;
                GL.GLPassThrough(2);
                GL.GLPassThrough(alignX);
                GL.GLPassThrough(_index);
                GL.GLPassThrough(stringIndex);
                GL.GLBegin(GL.gl_LINES);
                GL.GLVertex3d(0, bottom, 0);
                GL.GLVertex3d(0, bottom + family.GetLineSpacing(_gdiFont.Style) / emHeight, 0);
                GL.GLEnd();
                GL.GLPassThrough(stringIndex);
                return;
            }
            DrawLists(_polygons, text, x, y);
            if (!LowQuality || forceHighQuality)
            {
                GL.GLPushAttrib(GL.gl_ENABLE_BIT | GL.gl_LINE_BIT);
                GL.GLEnable(GL.gl_BLEND);
                GL.GLBlendFunc(GL.gl_SRC_ALPHA, GL.gl_ONE_MINUS_SRC_ALPHA);
                GL.GLEnable(GL.gl_LINE_SMOOTH);
                GL.GLLineWidth(1);
                DrawLists(_outlines, text, x, y);
                GL.GLPopAttrib();
            }
        }

        private void DrawLists(Dictionary<int, OutlineData> pages, string text, double x, double y)
        {
            GL.GLPushMatrix();
            GL.GLTranslated(x, y, 0);
            foreach (char character in text)
            {
                OutlineData page = Page(pages, character);
                if (page != null)
                {
                    // Each list moves the origin on by the character's advance.
                    GL.GLCallList(page.Base + (uint)(character & 255));
                }
            }
            GL.GLPopMatrix();
        }
    }
}
