// Stand-in for J2kCodec, the licensed outside JPEG 2000 (.jp2, .j2k) reader that can't be had here.
// Its licence check stays in force: no key unlocks it, and it reads nothing while it is locked.
using System;
using System.Drawing;

public static class J2kCodec
{
    public static void Unlock(string key)
    {
        throw new UnauthorizedAccessException("The JPEG 2000 codec refuses this licence key.");
    }

    public static Bitmap GetJ2K(string path)
    {
        throw new UnauthorizedAccessException("The JPEG 2000 codec is locked: " + path + " was not read.");
    }
}
