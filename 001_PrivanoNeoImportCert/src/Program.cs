/*
 * Imports one certificate file into a certificate store in two phases: Parameters parses and
 * validates the arguments, then X509Store performs the import. The import phase runs only if the
 * first phase finished without an exception. Each failure prints its message and sets
 * Environment.ExitCode. ImportCertException codes are mapped through
 * Utility.ConvertResultToReturn, other exceptions give Failure, and the run ends by printing the
 * exit code.
 */
namespace Privano.Neo.ImportCert
{
    using System;
    using System.Security.Cryptography.X509Certificates;

    /// <summary>
    /// 証明書ファイルを証明書ストアにインポートするプログラムです。
    /// </summary>
    class Program
    {
        /// <summary>
        /// 本インポートプログラムのメインルーチンです。
        /// </summary>
        /// <param name="args">コマンドラインからの入力データです。</param>
        static void Main(string[] args)
        {
            // Stays false when DoParameters throws, so the import does not run on rejected
            // arguments.
            bool parametersOk = false;
            Console.WriteLine(string.Empty);

            try
            {
                //初期化他
                DoParameters(args);
                parametersOk = true;
            }
            catch (ImportCertException ex)
            {
                // Argument errors also print the help text; for example, -Store foo raises
                // StoreNotSpecified with code Parameter, which ConvertResultToReturn turns into
                // ReturnCodes.Parameter, so the exit code is 2.
                Console.WriteLine(string.Format("{0}\r\n\r\n", ex.Message));
                Parameters.Help();
                Environment.ExitCode = (int)Utility.ConvertResultToReturn(ex.ResultCode);
            }
            catch (Exception ex)
            {
                // Any other exception during parsing gives exit code 1 without the help text.
                Console.WriteLine(ex.Message);
                Environment.ExitCode = (int)ReturnCodes.Failure;
            }

            if (parametersOk)
            {
                try
                {
                    DoImportCerts();
                    Console.WriteLine(Resources.Statements.ImportNormallyEnded);
                    // Environment.ExitCode becomes the process exit code because Main returns
                    // void.
                    Environment.ExitCode = (int)ReturnCodes.Ok;
                }
                catch (ImportCertException ex)
                {
                    Console.WriteLine(ex.Message);
                    Environment.ExitCode = (int)Utility.ConvertResultToReturn(ex.ResultCode);
                }
                catch (Exception ex)
                {
                    // A certificate file that exists but cannot be loaded, or a store that cannot
                    // be opened, ends here with exit code 1.
                    Console.WriteLine(ex.Message);
                    Environment.ExitCode = (int)ReturnCodes.Failure;
                }
            }

            Console.WriteLine(string.Format("\r\n{0}={1}", Resources.Statements.ShowExitCode, Environment.ExitCode));
        }

        static void wait()
        {
            Console.Read();
        }

        /// <summary>
        /// パラメータを解析・判定します。
        /// </summary>
        /// <param name="args">コマンドライン引数</param>
        private static void DoParameters(string[] args)
        {
            try
            {
                // Analyze builds the table that both checks read, and CheckSubOptions rejects a
                // Store still at none, so it must come after CheckMainOptions, which sets Store.
                Parameters.Analyze(args);

                Parameters.CheckMainOptions();
                Parameters.CheckSubOptions();
            }
            catch (ImportCertException ex)
            {
                throw ex;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// 証明書をストアにインポートします。
        /// </summary>
        private static void DoImportCerts()
        {
            try
            {
                // Only the file's existence was checked earlier, so loading is where a file that
                // is not a certificate first fails.
                using (X509Certificate2 cert = new X509Certificate2(Parameters.CertFile))
                {
                    StoreName storeName = GetStoreName();
                    StoreLocation storeLocation = GetLocation();
                    // LocalMachine stores need write rights on the machine store, so Open can fail
                    // without elevation; that failure reaches Main as a generic Exception and gives
                    // exit code 1. The using blocks release the store and the certificate either
                    // way.
                    using (X509Store store = new X509Store(storeName, storeLocation))
                    {
                        store.Open(OpenFlags.ReadWrite);
                        store.Add(cert);
                        store.Close();
                    }
                }
            }
            catch (ImportCertException ex)
            {
                throw ex;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Maps the parsed Store value to the framework StoreName; none has no mapping and raises
        /// an exception with code OptionValue, which gives exit code 2.
        /// </summary>
        private static StoreName GetStoreName()
        {
            StoreName storeName;
            switch (Parameters.Store)
            {
                case Parameters.StoreValues.Root:
                    storeName = StoreName.Root;
                    break;
                case Parameters.StoreValues.CertificateAuthority:
                    storeName = StoreName.CertificateAuthority;
                    break;
                default:
                    throw new ImportCertException(ResultCodes.OptionValue, Resources.Statements.StoreNotSpecified);
            }
            return storeName;
        }

        private static StoreLocation GetLocation()
        {
            // The location is fixed here; the Location option accepted by Parameters.Analyze is
            // not consulted.
            return StoreLocation.LocalMachine;
        }

    }

}
