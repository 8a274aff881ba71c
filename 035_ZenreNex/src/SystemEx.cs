/*
 * Groups Windows helpers: finding the program associated with a file extension through the shell's
 * AssocQueryString, loading an assembly together with its references, reading the target machine
 * from a DLL's PE header, and scaling a colour's brightness. UnmanagedDllIs64Bit builds on
 * GetDllMachineType. LoadAssemblyAndFamily calls itself for each reference not yet present in the
 * current AppDomain. Candidates are inspected in the reflection-only context first and are loaded
 * for execution only once their references have been handled.
 */
using System.Linq;

using System.Security.Cryptography;
using System.IO;


using System;

using System.Text;
using System.Runtime.InteropServices;
using System.Reflection;
using System.Drawing;


namespace ZenreNex
{
    public class SystemEx
    {
        /// <summary>
        /// Flag values for AssocQueryString that can be combined with bitwise OR; Init_ByExeName
        /// and Open_ByExeName share the value 0x2.
        /// </summary>
        [Flags]
        public enum AssocF
        {
            Init_NoRemapCLSID = 0x1,
            Init_ByExeName = 0x2,
            Open_ByExeName = 0x2,
            Init_DefaultToStar = 0x4,
            Init_DefaultToFolder = 0x8,
            NoUserSettings = 0x10,
            NoTruncate = 0x20,
            Verify = 0x40,
            RemapRunDll = 0x80,
            NoFixUps = 0x100,
            IgnoreBaseClass = 0x200
        }

        /// <summary>
        /// Chooses which association data AssocQueryString returns; numbering starts at 1 and each
        /// later member takes the next integer.
        /// </summary>
        public enum AssocStr
        {
            Command = 1,
            Executable,
            FriendlyDocName,
            FriendlyAppName,
            NoOpen,
            ShellNewValue,
            DDECommand,
            DDEIfExec,
            DDEApplication,
            DDETopic
        }

        /// <summary>
        /// The ushort base matches the 2-byte machine field that GetDllMachineType reads, so any
        /// value read can be cast even when no member matches it.
        /// </summary>
        public enum MachineType : ushort
        {
            IMAGE_FILE_MACHINE_UNKNOWN = 0x0,
            IMAGE_FILE_MACHINE_AM33 = 0x1d3,
            IMAGE_FILE_MACHINE_AMD64 = 0x8664,
            IMAGE_FILE_MACHINE_ARM = 0x1c0,
            IMAGE_FILE_MACHINE_EBC = 0xebc,
            IMAGE_FILE_MACHINE_I386 = 0x14c,
            IMAGE_FILE_MACHINE_IA64 = 0x200,
            IMAGE_FILE_MACHINE_M32R = 0x9041,
            IMAGE_FILE_MACHINE_MIPS16 = 0x266,
            IMAGE_FILE_MACHINE_MIPSFPU = 0x366,
            IMAGE_FILE_MACHINE_MIPSFPU16 = 0x466,
            IMAGE_FILE_MACHINE_POWERPC = 0x1f0,
            IMAGE_FILE_MACHINE_POWERPCFP = 0x1f1,
            IMAGE_FILE_MACHINE_R4000 = 0x166,
            IMAGE_FILE_MACHINE_SH3 = 0x1a2,
            IMAGE_FILE_MACHINE_SH3DSP = 0x1a3,
            IMAGE_FILE_MACHINE_SH4 = 0x1a6,
            IMAGE_FILE_MACHINE_SH5 = 0x1a8,
            IMAGE_FILE_MACHINE_THUMB = 0x1c2,
            IMAGE_FILE_MACHINE_WCEMIPSV2 = 0x169
        }

        /// <summary>
        /// When the output buffer is null, the call only stores the required length in characters
        /// in pcchOut, which is what allows the two-call pattern below.
        /// </summary>
        [DllImport("Shlwapi.dll", SetLastError = true, CharSet = CharSet.Unicode)]
        private static extern uint AssocQueryString(
          AssocF flags,
          AssocStr str,
          string pszAssoc,
          string pszExtra,
          [Out] StringBuilder pszOut,
          [In][Out] ref uint pcchOut
        );

        public string GetExecutableFromExtension(string doctype)
        {
            uint length = 0;
            // Without the Windows shell (another system than Windows) no program is associated with any extension.
            try { AssocQueryString(AssocF.Verify, AssocStr.Executable, doctype, null, null, ref length); } catch (DllNotFoundException) { return ""; }
            // The buffer gets the capacity reported by the first call, and the second call fills
            // it with the executable path. The return codes of both calls are ignored, so the
            // result is whatever the buffer holds afterwards.
            StringBuilder sb = new StringBuilder((int)length);
            AssocQueryString(AssocF.Verify, AssocStr.Executable, doctype, null, sb, ref length);
            return sb.ToString();
        }


        public bool LoadAssemblyAndFamily(string AssemblyFullPath, string ParentAssemblyFullName, string SearchPath = "")
        {
            bool ret = true;
            Assembly assembly = null;
            if (AssemblyFullPath.Contains("="))
            {
                try
                {
                    assembly = Assembly.ReflectionOnlyLoad(AssemblyFullPath);
                }
                catch
                {
                    if (!string.IsNullOrWhiteSpace(SearchPath))
                    {
                        // SearchPath is prefixed as it stands, so it must end with a directory
                        // separator. With 'bin\' and 'Lib, Version=...' the probe is
                        // 'bin\Lib.dll', built from the text before the first comma.
                        string dllpath = SearchPath + AssemblyFullPath.Extract(0, ",") + ".dll";
                        if (File.Exists(dllpath))
                        {
                            try
                            {
                                assembly = Assembly.ReflectionOnlyLoadFrom(dllpath);
                            }
                            catch { }
                        }
                    }
                }
            }
            else
            {
                try
                {
                    assembly = Assembly.ReflectionOnlyLoadFrom(AssemblyFullPath);
                }
                catch { }
            }

            // If every route fails to locate the assembly, nothing is loaded and the references
            // are never visited.
            if (assembly == null)
                return false;

            AssemblyName[] rAssemblies = assembly.GetReferencedAssemblies();


            // When the assembly directly references the parent, it is loaded at once and its other
            // references are not checked.
            if (rAssemblies.Select(x => x.FullName).ToList().Contains(ParentAssemblyFullName) == true)
            {
                if (AssemblyFullPath.Contains("="))
                    Assembly.Load(AssemblyFullPath);
                else
                    Assembly.LoadFile(AssemblyFullPath);
                return true;
            }
            else
            {
                foreach (AssemblyName name in rAssemblies)
                {
                    // The loaded-assembly list is read again for each reference because recursive
                    // calls in earlier iterations may have added to it.
                    Assembly[] assemblies = AppDomain.CurrentDomain.GetAssemblies();
                    Assembly ass = assemblies.Where(x => x.FullName == name.FullName).FirstOrDefault();
                    if (ass == null)
                    {
                        // The fallback matches by simple name alone, which is the part before the
                        // first comma, and only when the reference's VersionCompatibility is
                        // SameMachine.
                        ass = assemblies.Where(x => x.FullName.Extract(0, ",") == name.FullName.Extract(0, ",")
                                                                                && name.VersionCompatibility == System.Configuration.Assemblies.AssemblyVersionCompatibility.SameMachine).FirstOrDefault();
                    }
                    if (ass == null)
                    {
                        bool tmpret = false;
                        // The recursion passes this assembly's path or name as the parent and
                        // tries the reference's CodeBase as a path when one is set. A failed
                        // reference only clears ret, and the loop goes on with the remaining
                        // references.
                        if (name.CodeBase == null)
                        {
                            tmpret = LoadAssemblyAndFamily(name.FullName, AssemblyFullPath, SearchPath);
                        }
                        else
                        {
                            tmpret = LoadAssemblyAndFamily(name.CodeBase, AssemblyFullPath, SearchPath);
                        }
                        if (tmpret == false)
                        {
                            ret = false;
                        }
                    }
                }
            }
            // The assembly itself is loaded for execution only when every missing reference loaded
            // successfully.
            if (ret == true)
            {
                if (AssemblyFullPath.Contains("="))
                {
                    Assembly fullassembly = null;
                    try
                    {
                        // Resolving the display name in the reflection-only context yields a
                        // CodeBase that LoadFrom then loads. The explicit throw sends a null
                        // result into the same SearchPath fallback as a failed lookup.
                        fullassembly = Assembly.ReflectionOnlyLoad(AssemblyFullPath);
                        if (fullassembly != null)
                        {
                            fullassembly = Assembly.LoadFrom(fullassembly.CodeBase);
                        }
                        else
                        {
                            throw new Exception();
                        }
                    }
                    catch
                    {
                        if (!string.IsNullOrWhiteSpace(SearchPath))
                        {
                            string dllpath = SearchPath + AssemblyFullPath.Extract(0, ",") + ".dll";
                            if (File.Exists(dllpath))
                            {
                                try
                                {
                                    fullassembly = Assembly.LoadFrom(dllpath);
                                }
                                catch
                                {
                                    return false;
                                }
                            }
                        }
                    }
                }
                else
                {
                    Assembly.LoadFile(AssemblyFullPath);
                }
            }
            return ret;
        }

        public MachineType GetDllMachineType(string dllPath)
        {
            //
            // See http://www.microsoft.com/whdc/system/platform/firmware/PECOFF.mspx
            // Offset to PE header is always at 0x3C.
            // The PE header starts with "PE\0\0" =  0x50 0x45 0x00 0x00
            // ...followed by a 2-byte machine type field (see the document above for the enum).
            //
            FileStream fs = new FileStream(dllPath, FileMode.Open, FileAccess.Read);
            // The reader shares fs, so each Seek on the stream sets the position of the next read.
            // The Int32 found at 0x3C is the absolute offset of the PE signature.
            System.IO.BinaryReader br = new System.IO.BinaryReader(fs);
            fs.Seek(0x3c, SeekOrigin.Begin);

            Int32 peOffset = br.ReadInt32();
            fs.Seek(peOffset, SeekOrigin.Begin);

            UInt32 peHeader = br.ReadUInt32();  // "PE\0\0"
            // BinaryReader reads little-endian, so the bytes 'P','E',0,0 arrive as 0x00004550. A
            // non-PE file throws here, and a file too short for these offsets throws from the
            // reader.
            if (peHeader != 0x00004550)
                throw new Exception("Can't find PE header");

            // The machine field follows the signature directly, so no further seek is needed.
            MachineType machineType = (MachineType)br.ReadUInt16();  // This will be IMAGE_FILE_MACHINE_I386 or IMAGE_FILE_MACHINE_AMD64

            br.Close();
            fs.Close();

            return machineType;
        }

        /// <summary>
        /// Returns false for I386, true for IA64 or AMD64, and null for every other machine type,
        /// for example ARM. Exceptions from GetDllMachineType propagate to the caller.
        /// </summary>
        public bool? UnmanagedDllIs64Bit(string dllPath)
        {
            MachineType dllmachinetype = GetDllMachineType(dllPath);
            switch (dllmachinetype)
            {
                case MachineType.IMAGE_FILE_MACHINE_I386:
                    return false;
                case MachineType.IMAGE_FILE_MACHINE_IA64:
                case MachineType.IMAGE_FILE_MACHINE_AMD64:
                    return true;
            }
            return null;
        }

        /// <summary>
        /// Multiplies red, green and blue by (1 + coef), clamps each to 0..255 and keeps alpha as
        /// it is. For example, r = 200 with coef 0.7 gives 340, which is clamped to 255, and r =
        /// 100 with coef -0.3 gives 70. A coef of -1 or lower gives black.
        /// </summary>
        public static Color TransformColor(Color color, decimal coef)
        {
            int rgb = color.ToArgb();

            // ToArgb returns a signed int, and masking it with the uint literal promotes both to
            // long. Shifting right by 24 then yields alpha in 0..255 even when the int is
            // negative.
            int a = (int)((rgb & 0xFF000000) >> 24);
            int r = (rgb & 0x00FF0000) >> 16;
            int g = (rgb & 0x0000FF00) >> 8;
            int b = (rgb & 0x000000FF) >> 0;

            // Math.Round on a decimal rounds half to even, so 127.5 becomes 128 and 126.5 becomes
            // 126.
            r = Convert.ToInt32(Math.Round(Math.Min(Math.Max((decimal)0.0, (decimal)r + (decimal)r * coef), 255M)));
            g = Convert.ToInt32(Math.Round(Math.Min(Math.Max((decimal)0.0, (decimal)g + (decimal)g * coef), 255M)));
            b = Convert.ToInt32(Math.Round(Math.Min(Math.Max((decimal)0.0, (decimal)b + (decimal)b * coef), 255M)));

            return Color.FromArgb(a, r, g, b);
        }
    }
}
