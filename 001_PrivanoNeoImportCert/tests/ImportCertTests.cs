/*
 * Runs the compiled tool through mono with each argument quoted, captures its standard output with
 * line endings normalised, and checks exit code and text. The import test confirms the certificate
 * lands in the LocalMachine store by thumbprint, then removes it in a finally block. Bad-argument
 * cases expect their message first, the usage text after it, and exit code 2; a file that is no
 * certificate gives exit code 1 and no usage text.
 */
namespace Privano.Neo.ImportCert.Tests
{
    using System;
    using System.Diagnostics;
    using System.IO;
    using System.Linq;
    using System.Security.Cryptography.X509Certificates;
    using Xunit;

    /// <summary>
    /// Runs the built tool under Mono as a user does and reads its output and exit code.
    /// </summary>
    public class ImportCertTests
    {
        static readonly string Exe = typeof(Utility).Assembly.Location;
        static readonly string CertFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Test.cer");
        const string Help = "Usage: PrivanoNeoImportCert.exe -Store <store> -CertFile <file>";

        static Tuple<int, string> Run(params string[] args)
        {
            // Each argument is wrapped in double quotes and joined with spaces, so a path
            // containing spaces stays one argument; with no arguments only the tool path is
            // passed.
            var psi = new ProcessStartInfo("mono", string.Join(" ", new[] { Exe }.Concat(args).Select(a => "\"" + a + "\"")))
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
            };
            using (var process = Process.Start(psi))
            {
                // Output is read to the end before waiting, so the child cannot stall on a full
                // pipe.
                var output = process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                // CRLF becomes LF so the expected strings match on every platform.
                return Tuple.Create(process.ExitCode, output.Replace("\r\n", "\n"));
            }
        }

        [Theory]
        [InlineData("Root", StoreName.Root)]
        [InlineData("CertificateAuthority", StoreName.CertificateAuthority)]
        public void ImportsIntoTheLocalMachineStore(string storeOption, StoreName storeName)
        {
            // The certificate is loaded only for its thumbprint and for cleanup.
            var cert = new X509Certificate2(CertFile);
            var store = new X509Store(storeName, StoreLocation.LocalMachine);
            try
            {
                var result = Run("-Store", storeOption, "-CertFile", CertFile);

                Assert.Equal(0, result.Item1);
                Assert.Equal("\nImport normally ended!\n\nExitCode=0\n", result.Item2);
                store.Open(OpenFlags.ReadOnly);
                Assert.Single(store.Certificates.Find(X509FindType.FindByThumbprint, cert.Thumbprint, false));
            }
            finally
            {
                store.Close();
                // The store was opened read-only for the check, so it is reopened writable to
                // remove the certificate, even when an assertion failed.
                store.Open(OpenFlags.ReadWrite);
                store.Remove(cert);
                store.Close();
            }
        }

        /// <summary>
        /// The first value is the expected message and the rest fill args; the first case runs the
        /// tool with no arguments.
        /// </summary>
        [Theory]
        [InlineData("Argument is not set.")]
        [InlineData("OptionDuplicated", "-Unknown", "x")]
        [InlineData("OptionDuplicated", "Root")]
        [InlineData("OptionRepeated", "-Store", "Root", "-Store", "Root")]
        [InlineData("OptionNotSpecified", "-Store", "-CertFile")]
        [InlineData("Store option value is not specified.", "-Store", "My", "-CertFile", "Test.cer")]
        [InlineData("Store option value is not specified.", "-CertFile", "Test.cer")]
        [InlineData("Certificate file is not specified.", "-Store", "Root")]
        [InlineData("Certificate file is not specified.", "-Store", "Root", "-CertFile")]
        [InlineData("Certificate file is not correct.", "-Store", "Root", "-CertFile", "missing.cer")]
        public void BadArgumentsShowTheirMessageAndHelpAndExitWith2(string message, params string[] args)
        {
            var result = Run(args);

            Assert.Equal(2, result.Item1);
            var output = result.Item2;
            Assert.StartsWith("\n" + message, output);
            Assert.True(output.IndexOf(message) < output.IndexOf(Help));
            Assert.EndsWith("  2  The arguments are wrong.\n\nExitCode=2\n", output);
        }

        [Fact]
        public void AFileThatIsNoCertificateFailsWith1()
        {
            // The test assembly is a file that exists but is not a certificate.
            var result = Run("-Store", "Root", "-CertFile", typeof(ImportCertTests).Assembly.Location);

            Assert.Equal(1, result.Item1);
            Assert.DoesNotContain(Help, result.Item2);
            Assert.EndsWith("\nExitCode=1\n", result.Item2);
        }
    }
}
