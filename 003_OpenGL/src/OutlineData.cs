/*
 * Groups a base value with per-character width and height lists. The constructor stores the
 * caller's list references rather than copies.
 */
using System.Collections.Generic;

namespace OpenGL
{
    public class OutlineData
    {
        public uint Base;
        public List<float> CharacterWidths;
        public List<float> CharacterHeights;
        public OutlineData(uint _base, List<float> characterWidths, List<float> characterHeights)
        {
            Base = _base;
            CharacterWidths = characterWidths;
            CharacterHeights = characterHeights;
        }
    }
}
