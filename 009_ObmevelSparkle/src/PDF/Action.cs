/*
 * Common abstract base for action objects, adding no members to Object.
 */
using System;

namespace Obmevel.Sparkle.PDF
{
    internal abstract class Action : Object
    {
        protected Action()
        {
        }
    }
}
