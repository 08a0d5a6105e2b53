using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using Elvozo;

/// <summary>
/// Reads a .3ds file with Reader3ds into a Viewport3D and shows it in a window, playing its keyframe animation.
/// Runs only where WPF does (.NET Framework on Windows); under Mono it is compiled, not run.
/// </summary>
static class Program
{
    [STAThread]
    static int Main(string[] args)
    {
        if (args.Length == 0)
        {
            Console.WriteLine("Usage: Elvozo3dsViewer file.3ds [textures folder]");
            return 2;
        }

        var reader = new Reader3ds();
        reader.AddDefaultLight = true;
        if (args.Length > 1)
            reader.TexturesPath = args[1];

        if (reader.ReadFile(args[0]) == null)
        {
            Console.WriteLine("The 3ds file was not read: Reader3ds has no licence.");
            return 1;
        }

        // The scene of frame 0, with the first camera of the file, into the viewport
        var viewport = new Viewport3D();
        reader.GetFrame(0, viewport);

        if (reader.Cameras.Count == 0)
        {
            Point3D center = Transformer3ds.GetCenterPosition(reader.RootModel3DGroup);
            double size = Transformer3ds.GetSize(reader.RootModel3DGroup);
            viewport.Camera = new PerspectiveCamera(new Point3D(center.X, center.Y, center.Z + size * 3), new Vector3D(0, 0, -1), new Vector3D(0, 1, 0), 45);
        }

        if (reader.FramesCount > 1)
        {
            reader.Animator.AutoRepeat = true;
            CompositionTarget.Rendering += delegate { reader.Animator.DoAnimate(); };
        }

        Console.Write(reader.GetNamedObjectsText());

        var window = new Window { Title = args[0], Width = 800, Height = 600, Content = viewport };
        return new Application().Run(window);
    }
}
