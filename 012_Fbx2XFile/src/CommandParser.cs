/*
 * Turns the converter's command-line arguments into the shared static setting object that the rest
 * of the program reads. ParseCommandLine replaces setting with fixed defaults and walks the
 * arguments once. Tokens that start with a dash or a single slash are read as case-insensitive
 * flags, and any other token is taken as the one input file. It then fills in default model and
 * animation paths from the input or output name. Relative paths go through GetAbsoluteFileName,
 * which anchors them to the current directory. A true result means setting is ready; false means
 * usage or an error has already been printed.
 */
using System;

using Microsoft.DirectX.Direct3D;
using FbxModel = SELRATO.FbxModel;

namespace Fbx2XFile {
    public class CommandParser {
        /// <summary>
        /// Shared by every caller; each parse starts again from the defaults set just below.
        /// </summary>
        static public SETTINGS setting = new SETTINGS();  
        /// <summary>
        /// Returns false at once on /? or on an input file that doesn't exist. After a bad flag it
        /// keeps parsing, so every problem in one run is printed before false is returned.
        /// </summary>
        static public bool ParseCommandLine(string[] args)
        {
            //init
            setting = new SETTINGS();
		    setting.outputType = XFileFormat.Compressed;
		    setting.bZuP = true;
            setting.dUnitScale = 100;
            setting.bSwapWindingOrder = false;
            setting.bLeftHand = true;
            setting.bNotSeperate = true;

		    // Errors are only recorded here and reported after the loop, so later arguments are
		    // still checked.
		    bool bBadCommandLine = false;
		    bool bNoFilenameProvided = false;

		    int num_args = args.Length;
		    string arg = "";
		    string fileName = "";

		    for(int i=0; i< num_args; ++i)
		    {
			    arg = args[i];
			    // A "/" followed by another "/" is an absolute path, not a flag.
			    if( (arg.StartsWith("/") && arg.LastIndexOf('/') == 0) || arg.StartsWith("-"))
			    {
				    // Mapping '/' to '-' and lower-casing lets /Y, -y and -Y reach the same
				    // branch.
				    arg = arg.Replace('/', '-').ToLower();

				    if(arg == "-y")
				    {
					    setting.bZuP = false;
				    }
                    else if ( arg == "-r" )
                    {
                        setting.bLeftHand = false;
                    }
				    else if(arg == "-t")
				    {
					    setting.bGenTangents = true;
				    }
				    else if(arg == "-tb")
				    {
					    // /tb turns on tangents as well, so /t is not needed alongside it.
					    setting.bGenTangents = true;
					    setting.bGenBinormals = true;
				    }
				    else if(arg == "-o")
				    {
					    // The next token is taken as the file name whatever it looks like, so "/o
					    // /y" uses "/y" as the output name and never applies /y as a flag.
					    if( i+1 < num_args )
					    {
						    fileName = args[++i];
						    setting.bOutputFileProvided = true;
						    setting.strOutputFile = GetAbsoluteFileName(fileName.Trim());
					    }
					    else
					    {
						    Console.WriteLine("Incorrect flag usage: /o");
						    bBadCommandLine = true;
					    }
				    }
				    else if( arg == "-nt" )
				    {
					    setting.bNotCopyTexture = true;
				    }
				    else if( arg == "-d")
				    {
					    setting.bDeleteNoSkin = true;
				    }
				    else if( arg == "-w")
				    {
					    setting.bSwapWindingOrder = true;
				    }
				    else if( arg == "-xc")
				    {
					    // /xc, /xt and /x all overwrite the same field, so the last one on the
					    // line wins.
					    setting.outputType = XFileFormat.Compressed;
				    }
				    else if( arg == "-xt")
				    {
					    setting.outputType = XFileFormat.Text;
				    }
				    else if( arg == "-x")
				    {
					    setting.outputType = XFileFormat.Binary;
				    }
                    else if( arg == "-sx")
                    {
                        setting.bNotSeperate = false;
                    }
                    else if ( arg == "-nop" )
                    {
                        setting.bNoOpt = true;
                    }
                    else if ( arg == "-s" )
                    {
                        // Parsed with the invariant number format ("2.5"), whatever the culture, and
                        // without thousands separators. Overrides the default of 100.
                        if ( !( i + 1 < num_args && double.TryParse(args[++i], System.Globalization.NumberStyles.Float,
                                System.Globalization.CultureInfo.InvariantCulture, out setting.dUnitScale) ) )
                        {
                            Console.WriteLine("Incorrect flag usage: /s");
                            bBadCommandLine = true;
                        }
                    }
				    else if(arg == "-a")
				    {
					    if( i+1 < num_args )
					    {
						    fileName = args[++i];
						    setting.bAnimationFileProvided = true;
						    setting.strOutputAnimationFile = GetAbsoluteFileName(fileName.Trim());
					    }
					    else
					    {
						    Console.WriteLine("Incorrect flag usage: /a");
						    bBadCommandLine = true;
					    }
				    }
				    else if(arg == "-m")
				    {
					    if( i+1 < num_args )
					    {
						    fileName = args[++i];
						    setting.bMaterialFileProvided = true;
						    setting.strOutputMaterialFile = GetAbsoluteFileName(fileName.Trim());
					    }
					    else
					    {
						    Console.WriteLine("Incorrect flag usage: /m");
						    bBadCommandLine = true;
					    }
				    }
				    else if(arg == "-?")
				    {
					    // Returns false even when earlier flags were valid, so the caller runs no
					    // conversion.
					    DisplayUsage();
					    return false;
				    }
				    else
				    {
					    Console.WriteLine("Unrecognized or incorrect flag usage: {0}",arg);
					    bBadCommandLine = true;
				    }
			    }
			    else
			    {
				    // A second bare token is reported, but parsing goes on and the first input
				    // file stays in effect.
				    if (setting.bInputFileProvided)
				    {
					    Console.WriteLine("Too many input files provided: {0}\n", arg);
					    bBadCommandLine = true;
				    }
				    else
				    {
					    setting.bInputFileProvided = true;
					    setting.strInputFile = GetAbsoluteFileName(arg.Trim());

                        // A missing input file stops parsing at once and skips the "/?" hint
                        // printed for other errors.
                        if ( !System.IO.File.Exists( setting.strInputFile ) )
                        {
                            Console.WriteLine("Error: cannot find the Input file:"+setting.strInputFile);
                            return false;
                        }
                    }
                }
            }

		    if( !setting.bInputFileProvided )
		    {
			    bNoFilenameProvided = true;			
		    }

		    // Example: input C:\models\hero.fbx with no /o gives C:\models\hero.x. With no /a, the
		    // block below puts the animation in C:\models\hero_anim.x.
		    if( setting.bInputFileProvided && !setting.bOutputFileProvided)
		    {
			    string dir =  System.IO.Path.GetDirectoryName(setting.strInputFile);
			    string file = System.IO.Path.GetFileNameWithoutExtension(setting.strInputFile);
			    setting.strOutputFile = GetAbsoluteFileName(System.IO.Path.Combine(dir, file + ".x"));
		    }
		    if( setting.bInputFileProvided && !setting.bAnimationFileProvided)
		    {
			    string dir =  System.IO.Path.GetDirectoryName(setting.strInputFile);
			    string file = System.IO.Path.GetFileNameWithoutExtension(setting.strInputFile);
			    setting.strOutputAnimationFile = GetAbsoluteFileName(System.IO.Path.Combine(dir,  file + "_anim.x"));
		    }
            // This runs after the input-based default, so when /o is given without /a the
            // animation name follows the output instead: "/o out\a.x" yields <current
            // directory>\out\a_anim.x.
            if (setting.bOutputFileProvided && !setting.bAnimationFileProvided)
            {
                string dir = System.IO.Path.GetDirectoryName(setting.strOutputFile);
                string file = System.IO.Path.GetFileNameWithoutExtension(setting.strOutputFile);
                setting.strOutputAnimationFile = GetAbsoluteFileName(System.IO.Path.Combine(dir, file + "_anim.x"));
            }

		    // A missing input outranks flag errors, so the full usage is shown instead of the
		    // short hint.
		    if ( bNoFilenameProvided )
		    {
			    DisplayUsage();
			    return false;
		    }
            else if ( bBadCommandLine )
		    {
			    Console.WriteLine("Type \"Fbx2X.exe /?\" for a complete list of options");
			    return false;
		    }					

		    return true;	
        }
        /// <summary>
        /// Rooted names come back untouched. In a relative name, each character from
        /// GetInvalidPathChars becomes '_' and the result is joined to the working directory, so
        /// "model.fbx" run from C:\work becomes C:\work\model.fbx.
        /// </summary>
        private static string GetAbsoluteFileName( string filename )
        {
            if ( System.IO.Path.IsPathRooted( filename ) )
                return filename;

            char[] invalidPathChars = System.IO.Path.GetInvalidPathChars();

            for ( int i = 0; i < invalidPathChars.Length; ++i )
                filename = filename.Replace( invalidPathChars[i], '_' );

            return System.IO.Path.Combine( System.IO.Directory.GetCurrentDirectory(), filename );
        }

        /// <summary>
        /// Each shown call is followed by ParseCommandLine returning false.
        /// </summary>
        private static void DisplayUsage()
        {
            Console.WriteLine();
            Console.WriteLine("Usage:  Fbx2X.exe  <options> <input filename>");
            Console.WriteLine( "" );
            Console.WriteLine("   <input filename>    Input fbx filename. ");
            Console.WriteLine("             (Default: output compressed model with its animation.)");
            Console.WriteLine("   /sx                 Seperate animation from the mesh before exporting");
            Console.WriteLine("   /d                  Delete meshes without skin info before exporting");
            Console.WriteLine("   /o <file>           Optional output model filename");
            Console.WriteLine("   /a <file>           Optional output animation filename");
            Console.WriteLine("   /m <file>           Optional output material filename");
            Console.WriteLine("   /y                  Force the Y axis to up direction.( Default: Z is up!)");
            Console.WriteLine("   /r                  Force to right-hand coordinate( Default: left-hand coord!)");
            Console.WriteLine("   /s <scale>          The equivalent number of centimeters.( Default: scale is 1m!)");
            Console.WriteLine("   /w                  Force swap the winding order");
            Console.WriteLine("   /nop                Not optimize the mesh before exporting");
            Console.WriteLine("   /nt                 Not copy textures to destination");
            Console.WriteLine("   /xc                 Convert to .x compressed binary file( Default)");
            Console.WriteLine("   /x                  Convert to .x binary file");
            Console.WriteLine("   /xt                 Convert to .x text file");
            Console.WriteLine("   /?                  To see this help information.");
            Console.WriteLine( "" );
        }
    }
}
