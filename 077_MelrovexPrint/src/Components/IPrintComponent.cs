/*
 * Defines the contract for a tree of printable pieces: each one owns child components, tracks
 * whether it has printed, and renders into a given space, returning the area it used.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using Melrovex.Print.Utills;

namespace Melrovex.Print.Components
{
    public enum ComponentPrintState
    {
        NotPrinted,
        PrintingInProgress,
        Printed
    }

    public interface IPrintComponent : IDisposable
    {
        PrintComponentCollection Components { get; }

        IPrintComponent Parent { get; set; }

        ComponentPrintState State { get; }

        bool IsShared { get; }

        Point Location { get; set; }

        Size PrintedArea { get; }

        Size Size { get; }

        Size Render(Size size);

        void ResetState();
    }
}
