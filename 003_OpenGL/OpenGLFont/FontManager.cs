using System;
using System.Collections.Generic;
using System.Drawing;

namespace OpenGLFont
{
    /// <summary>
    /// Holds the program's GL fonts. A font's index here is the font number that its feedback text
    /// records carry.
    /// </summary>
    public class FontManager
    {
        private List<FontGeneric> _fonts = new List<FontGeneric>();

        public FontGeneric NewFont(Font font)
        {
            FontGeneric newFont = new FontGeneric(font, _fonts.Count);
            _fonts.Add(newFont);
            return newFont;
        }

        public FontGeneric getFont(int index)
        {
            return _fonts[index];
        }

        /// <summary>
        /// Display lists belong to a rendering context, so after a new context is made current on
        /// the device context hdc every font builds its characters again in it.
        /// </summary>
        public void RegenerateFonts(IntPtr hdc)
        {
            foreach (FontGeneric font in _fonts)
            {
                font.ReBuildFont();
            }
        }
    }
}
