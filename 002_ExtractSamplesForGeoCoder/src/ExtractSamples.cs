/*
 * Runs as an installer custom action that, during Install, unpacks four sample-project zip
 * archives (C# and VB Silverlight samples and their web projects) into folders named after each
 * archive. Each archive goes through ExtractZipFile, which runs a bundled 7z.exe with no window
 * and waits for it, so the extractions happen one after another. All paths come from GetBasePath,
 * which works from the assembly's own location.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Configuration.Install;
using System.Diagnostics;
using System.IO;
using System.Reflection;

namespace ExtractSamplesForGeoCoder
{
    /// <summary>
    /// RunInstaller(true) lets installer tools find and run this class.
    /// </summary>
    [System.ComponentModel.RunInstaller(true)]
    public class ExtractSamples : Installer
    {
        private System.ComponentModel.IContainer components = null;

        public ExtractSamples()
        {
        }

        public override void Install(IDictionary stateSaver)
        {
            string basePath = GetBasePath();

           ExtractZipFile(basePath + @"\HowDoISamples\CSharp HowDoISamples\CSharp Silverlight HowDoISamples.zip", basePath + @"\HowDoISamples\CSharp HowDoISamples\CSharp Silverlight HowDoISamples");
           ExtractZipFile(basePath + @"\HowDoISamples\CSharp HowDoISamples\CSharp Silverlight HowDoISamples.Web.zip", basePath + @"\HowDoISamples\CSharp HowDoISamples\CSharp Silverlight HowDoISamples.Web");


           ExtractZipFile(basePath + @"\HowDoISamples\VB HowDoISamples\VB Silverlight HowDoISamples.zip", basePath + @"\HowDoISamples\VB HowDoISamples\VB Silverlight HowDoISamples");
           ExtractZipFile(basePath + @"\HowDoISamples\VB HowDoISamples\VB Silverlight HowDoISamples.Web.zip", basePath + @"\HowDoISamples\VB HowDoISamples\VB Silverlight HowDoISamples.Web");


           // The base call comes after extraction, so a failed extraction stops the install before
           // the base installer runs.
           base.Install(stateSaver);

        }

        private void ExtractZipFile(string zipFile, string targetPath)
        {
            Process process = new Process();
            process.StartInfo.UseShellExecute = false;
            process.StartInfo.CreateNoWindow = true;
            try
            {
                process.StartInfo.FileName = GetBasePath() + @"\Miscellaneous\InstallationFiles\7z.exe";

                // The x command extracts with folder structure, -y answers yes to every prompt,
                // such as overwrites, and -o sets the output folder; the quotes keep paths with
                // spaces as single arguments.
                process.StartInfo.Arguments = string.Format("x \"{0}\" -y -o\"{1}\"", zipFile, targetPath);
                process.Start();
                process.WaitForExit();
            }
            catch (Exception e)
            {
                // InstallException reports the failure to the installer framework, with the
                // archive name and the original exception.
                throw new InstallException(string.Format("Extracting {0} failed.", zipFile), e);
            }
            finally
            {
                process.Dispose();
            }
        }

        string GetBasePath()
        {
            string assemblyFolder = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\";
            // Goes two levels up; an assembly in C:\Root\A\B gives C:\Root as the base path.
            return new DirectoryInfo(assemblyFolder).Parent.Parent.FullName;
        }


        /// <summary>
        /// Calls to this method are compiled only when the INDEBUG symbol is defined.
        /// </summary>
        [Conditional("INDEBUG")]
        void TraceMessage(string value)
        {
            Trace.WriteLine(string.Format("Install: {0}", value));


            StreamWriter sw = new StreamWriter(@"C:\Documents and Settings\Administrator\Desktop\debug.txt");

            sw.WriteLine(string.Format("Install: {0}", value));
            sw.Close();
        }

        protected override void Dispose(bool disposing)
        {
            // Disposes the container only when it was created and disposal is explicit.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
        }

    }
}
