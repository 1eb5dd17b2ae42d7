/*
 * Declares a delegate type with EventHandler's (object, EventArgs) parameters.
 */
using System;


namespace PollTimer
{
    public delegate void PollTmrElapsed(object sender, EventArgs evtArgs);
}
