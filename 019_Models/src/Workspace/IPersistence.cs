/*
 * Exposes one Changed event for implementers to raise.
 */
using System;

namespace Models.Workspace
{
    public interface IPersistence
    {
        event EventHandler Changed;
    }
}
