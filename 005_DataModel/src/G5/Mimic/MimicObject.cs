/*
 * Models a mimic object as a named, positioned group of components and computes its bounding
 * rectangles from the font's glyphs. Both outline methods look up each component's glyph, shift
 * its rectangle by the component's X and Y, and take the union. One uses the current codepoint and
 * the full character cell; the other uses the codepoint for a given state and only the lit pixels.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;

namespace DataModel.G5.Mimic;

/// <summary>
/// Represents a object that can be drawn on screen like 'ST' or 'SHRT Trip'. Object is composed of Components.
/// </summary>
public class MimicObject
{
    public MimicObject()
    {
        
    }
    /// <summary>
    /// Copies the flags, name and position. Components are rebuilt through the Component copy
    /// constructor only when copyComponents is true; otherwise the new object starts with none.
    /// </summary>
    public MimicObject(MimicObject obj, bool copyComponents = true)
    {
        Enabled      = obj.Enabled;
        Controllable = obj.Controllable;
        Name         = obj.Name;
        X            = obj.X;
        Y            = obj.Y;
        
        if (!copyComponents)
            return;

        var noOfComponents = obj.Components.Count;
        for (int i = 0; i < noOfComponents; i++)
            Components.Add(new Component(obj.Components[i]));
    }
    public List<Component> Components { get; set; } = [];
    public bool            Controllable { get; set; }
    public bool Enabled { get; set; }
    public bool IsMapped
    {
        // An object with no components counts as mapped, and likewise as static below.
        get { return Components.All(component => component.IsMapped || component.IsStatic); }
    }

    public bool IsStatic => Components.TrueForAll((c) => c.IsStatic);

    public string Name { get; set; }

    public int X { get; set; }
    public int Y { get; set; }

    /// <summary>
    /// Calculates combined character outline from all this object's components
    /// </summary>
    /// <param name="font">Font to use</param>
    /// <returns></returns>
    public Rect GetCharacterOutline(MimicFont font)
    {
        const double init = 0.0d;
        // All four bounds start at 0, so the union always contains the origin. A component cell at
        // (12, 0) of 6 by 8 gives Rect(0, 0, 18, 8), and no components give an empty rectangle at
        // (0, 0).
        double left = init, top = init, right = init, bottom = init;

        var count = Components.Count;
        for (int i = 0; i < count; i++)
        {
            Component comp      = Components[i];
            int       codepoint = comp.CurrentCodepoint;

            Rect outline = font.GlyphForCodepoint(codepoint).GetCharacterOutline();
            outline.X += comp.X;
            outline.Y += comp.Y;

            if (left > outline.Left)
                left = outline.Left;

            if (top > outline.Top)
                top = outline.Top;

            if (right < outline.Right)
                right = outline.Right;

            if (bottom < outline.Bottom)
                bottom = outline.Bottom;
        }

        var width  = right - left;
        var height = bottom - top;

        return new Rect(left, top, width, height);
    }

    /// <summary>
    /// Calculates combined visible outline from all this object's components
    /// </summary>
    /// <param name="state">ObjectState to use</param>
    /// <param name="font"> Font to use</param>
    /// <returns></returns>
    public Rect GetVisibleOutlineForState(int state, MimicFont font)
    {
        const double init = 0.0d;
        double left = init, top = init, right = init, bottom = init;

        var count = Components.Count;
        for (int i = 0; i < count; i++)
        {
            Component comp      = Components[i];
            // An empty glyph contributes Rect(0, 0, 0, 0) shifted to the component position, which
            // can still push right or bottom out to that point.
            int       codepoint = comp.GetCodepointForState(state);

            Rect outline = font.GlyphForCodepoint(codepoint).GetVisibleOutline();
            outline.X += comp.X;
            outline.Y += comp.Y;

            if (left > outline.Left)
                left = outline.Left;

            if (top > outline.Top)
                top = outline.Top;

            if (right < outline.Right)
                right = outline.Right;

            if (bottom < outline.Bottom)
                bottom = outline.Bottom;
        }

        var width  = right - left;
        var height = bottom - top;

        return new Rect(left, top, width, height);
    }

    public override string ToString()
    {
        return Name;
    }
}
