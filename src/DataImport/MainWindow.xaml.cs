/*
 * Imports a ZIP data file, opened with the value typed into textBoxHeslo, into a newly created SQL
 * Server database from a WPF window. The import button copies the form values into fields and
 * starts a BackgroundWorker, and DoImport then runs the whole job off the UI thread. It creates or
 * replaces the database, grants rights, creates every table described by DataSource, loads rows on
 * up to _maxThreads threads, checks row counts, and finishes by writing portal-user and role rows.
 * Status text reaches the window through the Dispatcher and progress through ReportProgress. A
 * true result from DoImport is reported as a cancellation, and any exception is reported as the
 * worker's Error.
 */
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Threading;
using System.Text;
using System.Windows;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Timers;
using System.Diagnostics;

namespace DataImport
{
    public partial class MainWindow : Window
    {
        /// <summary>
        /// Path of the ZIP file chosen in the dialog or passed in through Application properties;
        /// DoImport stops with a status message when it is empty.
        /// </summary>
        private string _fileName;
        private string _heslo;
        private string _dbName;
        private bool _checkOsCislo;
        private string _osCislo;
        private string _login;
        private bool _checkRole;
        private string _role;
        /// <summary>
        /// Names of tables whose rows are not loaded or counted. It is rebuilt from textBoxSkip on
        /// LostFocus and on each import click, and DoImportTable rereads it while a load is
        /// running.
        /// </summary>
        private HashSet<string> _skipTables = new HashSet<string>();
        /// <summary>
        /// Upper bound on concurrent table-load threads, overwritten from textBoxThreadsCount on
        /// each import click; a value of 1 loads tables inline on the worker thread.
        /// </summary>
        private int _maxThreads = 5;
        /// <summary>
        /// Holds the exception from a failing load thread. Threads only write it and the worker
        /// only reads it, which is why it is volatile; when several threads fail, the last write
        /// wins.
        /// </summary>
        private volatile Exception _threadError;

        /// <summary>
        /// Row and table counters shared by the worker and the load threads. _pocetRadku is the
        /// total across tables that are not skipped and is the denominator of load-phase progress.
        /// </summary>
        private int _pocetTabulek;
        private int _pocetTabulekZprac;
        private int _pocetRadku;
        private int _pocetRadkuZprac;
        /// <summary>
        /// Start of the current phase, used only for the remaining-time estimate; DoImport resets
        /// it at the start of each phase so each estimate begins from zero.
        /// </summary>
        private DateTime jobStartTime;

        private BackgroundWorker bWorker;
        /// <summary>
        /// CommandParameter of the selected rb_db radio button. It is passed to every Database
        /// constructor and to Database.Exists, so all connections in one run use the same
        /// selection.
        /// </summary>
        private string rb_db_value = "";

        public MainWindow()
        {
            InitializeComponent();

            // The worker supports cancellation and progress; Stop and window closing both rely on
            // CancellationPending, which DoImport polls between tables.
            bWorker = new BackgroundWorker();
            bWorker.WorkerSupportsCancellation = true;
            bWorker.DoWork += new DoWorkEventHandler(bWorker_DoWork);
            bWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(bWorker_RunWorkerCompleted);
            bWorker.WorkerReportsProgress = true;
            bWorker.ProgressChanged += new ProgressChangedEventHandler(bWorker_ProgressChanged);
        }


        /// <summary>
        /// Provede akci v hlavním threadu UI
        /// </summary>
        /// <param name="a"></param>
        public static void UiInvoke(Action a)
        {
            // Dispatcher.Invoke is synchronous, so a worker or load thread calling this waits
            // until the UI thread has run the action.
            Application.Current.Dispatcher.Invoke(a);
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            // A file name placed in Application.Current.Properties before the window loads is
            // preselected as if chosen in the dialog.
            if (Application.Current.Properties.Contains("FileName"))
            {
                string fileName = Application.Current.Properties["FileName"].ToString();
                _SetFileName(fileName);
            }
            string sqlcmd = Database.Sqlcmd;
            if (!File.Exists(sqlcmd))
            {
                // Replace strips the executable name so the message shows only the configured
                // directory.
                string msg = "V adresáři " + Database.Sqlcmd.Replace("sqlcmd.exe", "") + " zadaném v parametru sqlcmd v config souboru nebyl nalezen sqlcmd.exe!";
                // When the configured sqlcmd.exe is missing, a search is made. A path that is
                // found replaces Database.Sqlcmd for the rest of the session, and import stays
                // disabled if nothing is found.
                sqlcmd = Utils.FindFilePath("sqlcmd.exe");
                if (!string.IsNullOrEmpty(sqlcmd))
                {
                    Database.Sqlcmd = sqlcmd;
                    msg += "\r\n\r\nSprávné umístění souboru sqlcmd.exe je " + sqlcmd;
                }
                MessageBox.Show(msg, "Cesta k sqlcmd.exe", MessageBoxButton.OK,MessageBoxImage.Hand);
                buttonImport.IsEnabled = !string.IsNullOrEmpty(sqlcmd);
            }
        }


        private void bWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            // DoImport returns true for a stop, a refused overwrite or a failed database step.
            // Setting Cancel makes RunWorkerCompleted show the interrupted status instead of the
            // message DoImport last wrote.
            if (DoImport())
            {
                e.Cancel = true;
            }
        }

        private void bWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // A false return from DoImport, for example a missing file name, is neither cancelled
            // nor an error, so the status text set inside DoImport stays visible.
            if (e.Cancelled)
            {
                _SetStatus("Přerušeno");
            }
            else if (e.Error != null)
            {
                // Exceptions rethrown by DoImport, such as connection failures, ZIP errors or a
                // load-thread error, arrive here and are written to the trace log with a
                // timestamp.
                _SetStatus("Nastala chyba. Je zapsána v souboru Trace.log");
                Trace.WriteLine(string.Format("-- {0:s}", DateTime.Now));
                Trace.TraceError(e.Error.ToString());
                Trace.WriteLine("--");
            }
            else if (e.Result != null)
            {
                _SetStatus(e.Result.ToString());
            }
            // The buttons and progress bar are reset for every outcome, so a new import can be
            // started after any kind of end.
            buttonImport.IsEnabled = true;
            buttonStop.IsEnabled = false;
            progressBar1.Value = 0;
        }

        private void bWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // updateProgress reports percent multiplied by 1000 so that ReportProgress's integer
            // keeps three decimals. For example, 3 of 12 gives 25000, which becomes 25.0 here.
            double val = (double)e.ProgressPercentage / 1000;
            progressBar1.Value = val;

            TimeSpan elapsed = DateTime.Now - jobStartTime;
            if (val > 0 && val < 100)
            {
                // Linear extrapolation from elapsed time. For example, 60 s elapsed at 25 % gives
                // 60000 / 25 * 75 = 180000 ms, which is shown as 3m 0s.
                TimeSpan remaining = TimeSpan.FromMilliseconds((elapsed.TotalMilliseconds / val) * (100 - val));
                l_cas.Content = "Zbývající čas: " + FormatRemainingTime(remaining);
            }
            else
            {
                l_cas.Content = "";
            }
        }

        /// <summary>
        /// Builds day, hour, minute and second parts, starting from the first non-zero unit, and
        /// keeps only the two largest. For example, 1 day 2 h 3 m 4 s becomes "1d 2h", 5 m 7 s
        /// becomes "5m 7s", and 9 s becomes "9s".
        /// </summary>
        private static string FormatRemainingTime(TimeSpan ts)
        {
            var parts = new List<string>();
            if (ts.Days > 0) parts.Add($"{ts.Days}d");
            // Once a larger unit is present, smaller zero units are still added, so 1 day 0 h 5 m
            // shows as "1d 0h".
            if (ts.Hours > 0 || parts.Count > 0) parts.Add($"{ts.Hours:0}h");
            if (ts.Minutes > 0 || parts.Count > 0) parts.Add($"{ts.Minutes:0}m");
            parts.Add($"{ts.Seconds:0}s");
            return string.Join(" ", parts.Take(2));
        }
        private void _SetStatus(string text)
        {
            UiInvoke(() => { textBoxStatus.Text = text; });
        }

        /// <summary>
        /// Formats with string.Format and marshals the text to the UI thread through the
        /// single-argument overload.
        /// </summary>
        private void _SetStatus(string format, params object[] arg)
        {
            string text = string.Format(format, arg);
            _SetStatus(text);
           
        }

        /// <summary>
        /// Doubles single quotes so a value can sit inside a quoted SQL literal, so a'b becomes
        /// a''b; null passes through unchanged.
        /// </summary>
        private static string SqlText(string value)
        {
            return value == null ? null : value.Replace("'", "''");
        }

        private void _SetFileName(string fileName)
        {
            _fileName = fileName;
            textBoxFile.Text = _fileName;
            // A databaseName app setting always wins over a name derived from the file.
            string dbName = ConfigurationManager.AppSettings["databaseName"];
            if (!String.IsNullOrWhiteSpace(dbName))
            {
                textBoxDbName.Text = dbName;
            }
            else
            {
               
                // Without the setting, the file name without extension has its dots replaced, so
                // export.full.zip suggests export_full.
                textBoxDbName.Text = Path.GetFileNameWithoutExtension(_fileName).Replace('.', '_');
            }
        }

        private void buttonFile_Click(object sender, RoutedEventArgs e)
        {
            var dialog = new Microsoft.Win32.OpenFileDialog()
            {
                DefaultExt = ".zip",
                Filter = "ZIP Files (*.zip)|*.zip"
            };
            bool? result = dialog.ShowDialog();
            if (result == true)
            {
                _SetFileName(dialog.FileName);
            }
        }

        private void buttonImport_Click(object sender, RoutedEventArgs e)
        {

            // Every form value is copied into fields on the UI thread because DoImport runs on the
            // worker thread and must not read controls directly.
            _dbName = textBoxDbName.Text;
            _checkOsCislo = checkBoxOsCislo.IsChecked.GetValueOrDefault() ? true : false;
            _osCislo = textBoxOsCislo.Text;
            _login = textBoxLogin.Text;
            _checkRole = checkBoxRole.IsChecked.GetValueOrDefault() ? true : false;
            _role = textBoxRole.Text;
            // Int32.Parse throws on non-numeric text, so a bad thread count fails here before the
            // worker starts.
            _maxThreads = Int32.Parse(textBoxThreadsCount.Text);
            // Spaces are removed and empty entries dropped, so "a, b,,c" yields the set {a, b, c}.
            _skipTables = textBoxSkip.Text.Replace(" ", "").Split(',').Where(t => !String.IsNullOrEmpty(t)).ToHashSet();

            var arch = new List<string> { "archiv", "archiv_pis", "dbarch", "dbarch_process", "logarch", "logarch_prop", "sqlarch"  };
            var blob = new List<string> { "info_blob", "info_blob2" };
            var vyplaty = new List<string> { "archiv_vl", "archiv_vl_blob", "dbarch_vl_notif" };
            var zpravy = new List<string> { "zpr_adresati", "zpravy", "zpr_sablony", "zpr_sab_oscisla", "zpr_sab_emaily", "zpr_prilohy", "zpr_notif_prilohy", "zpr_notif_adr", "zpr_notif" };
            
            // Each checked group checkbox adds its fixed table list to the typed skip set; the
            // result is a union, so duplicates do not matter.
            if (cb_archivy.IsChecked.GetValueOrDefault()) _skipTables = _skipTables.ToList().Concat(arch).Distinct().ToHashSet();
            if (cb_bloby.IsChecked.GetValueOrDefault()) _skipTables = _skipTables.ToList().Concat(blob).Distinct().ToHashSet();
            if (cb_vypl_listek.IsChecked.GetValueOrDefault()) _skipTables = _skipTables.ToList().Concat(vyplaty).Distinct().ToHashSet();
            if (cb_zpravy.IsChecked.GetValueOrDefault()) _skipTables = _skipTables.ToList().Concat(zpravy).Distinct().ToHashSet();
            
            _heslo = textBoxHeslo.Text;

            // When no radio button is checked, rb_db_value keeps its previous value, which is
            // initially empty.
            if (rb_db0.IsChecked.GetValueOrDefault()) rb_db_value = rb_db0.CommandParameter.ToString();
            else if (rb_db2.IsChecked.GetValueOrDefault()) rb_db_value = rb_db2.CommandParameter.ToString();
            else if (rb_db3.IsChecked.GetValueOrDefault()) rb_db_value = rb_db3.CommandParameter.ToString();

            Database db = new Database(rb_db_value);
            // Shows the server of the chosen Database selection together with the target database
            // name.
            tb_connection.Text = db._SqlServer + ":" + _dbName;

            // RunWorkerAsync throws if the worker is still busy, but the import button is disabled
            // right after this call and stays disabled until RunWorkerCompleted.
            bWorker.RunWorkerAsync();
            buttonImport.IsEnabled = false;
            buttonStop.IsEnabled = true;
        }

        /// <summary>
        /// Importuje data z dat. souboru do nové databáze
        /// </summary>
        /// <returns> Pri chybe true</returns>
        private bool DoImport()
        {
            DateTime startTime = DateTime.Now;
            jobStartTime = startTime;
            // Vycisteni vstupu...
            if (string.IsNullOrEmpty(_fileName))
            {
                _SetStatus("Není zadán vstupní soubor!");
                return false;
            }
            string dbName = _dbName;
            if (string.IsNullOrWhiteSpace(dbName))
            {
                _SetStatus("Není zadán název databáze!");
                return false;
            }


            // Kontrola existence databáze...
            _SetStatus("Kontrola existence databáze {0} ...", dbName);
            bool exists;
            try
            {
                // An SqlException from this first contact with the server is shown with a
                // checklist and then rethrown, so the run ends as an error and is logged.
                exists = Database.Exists(dbName, rb_db_value);
                if (exists)
                {
                    // Answering No ends the run as cancelled and leaves the existing database
                    // untouched.
                    if (MessageBox.Show("Databáze s názvem " + dbName + " již existuje!\n\nPřepsat?", "", MessageBoxButton.YesNo, MessageBoxImage.Question) == MessageBoxResult.No)
                        return true;
                }
            }
            catch (System.Data.SqlClient.SqlException ex)
            {
                MessageBox.Show("Při připojování k databázovému serveru nastala chyba: " + ex.Message + "\r\n\r\n" +
                    "Zkontroluj:\r\n1) Zda je zadán správný název DB serveru a instance\r\n2) Zda je zadán správný login a heslo\r\n" +
                    "3) Zda je login povolen (v SQL Management Studiu/Security/Logins - červený křížek)\r\n" +
                    "4) Zda je na DB serveru povolena SQL autentizace (v SQL Management Studiu pravoklik na server/Properties/Security)\r\n" +
                    "5) Zda je na DB serveru povoleno Allow Remote Connections (v SQL Management Studiu pravoklik na server/Properties/Connections)\r\n" +
                    "6) Zda je na DB serveru povolen protokol Named pipes \r\n" +
                    "  (v Správa Počítače/Služby a aplikace/SQL Server Configuration Manager - položka SQL Server Network Configuration) ",
                    "", MessageBoxButton.OK, MessageBoxImage.Hand);

                throw;
            }

            Database db = new Database(rb_db_value);


            if (exists)
            {
                // Smazani existujici databaze...

                db.DropDatabase(dbName);
                // Existence is checked again after the drop; if the database is still present, the
                // run stops so nothing is loaded into the old database.
                exists = Database.Exists(dbName, rb_db_value);
                if (exists)
                {
                    MessageBox.Show("Původní databázi s názvem " + dbName + " se nepodařilo smazat.", "", MessageBoxButton.OK, MessageBoxImage.Hand);
                    return true;
                }
            }

            // Založení databáze...
            _SetStatus("Založení databáze {0} ...", dbName);
            // When creation fails, SqlCmdTest tells apart a failed sqlcmd connection from a failed
            // create statement, so the message names the likely cause.
            exists = db.CreateDatabase(dbName, out string output);
            if (!exists)
            {
                if (!db.SqlCmdTest(out string output2))
                {
                    MessageBox.Show("Připojení k DB serveru pomocí sqlcmd.exe se nezdařilo (může to být chybějícím ODBC driverem): " + output2, "",
                        MessageBoxButton.OK, MessageBoxImage.Hand);
                }
                else
                {
                    MessageBox.Show("Vytvoření databáze pomocí sqlcmd.exe se nezdařilo): " + output, "",
                        MessageBoxButton.OK, MessageBoxImage.Hand);
                }
                return true;
            }

            // A successful create result alone is not trusted; the database must also be visible
            // to Database.Exists before the connection is opened.
            exists = Database.Exists(dbName, rb_db_value);
            if (!exists)
            {
                MessageBox.Show("Databázi s názvem " + dbName + " se nepodařilo vytvořit. " + output, "", MessageBoxButton.OK, MessageBoxImage.Hand);
                return true;
            }

            db.CreateConnection(dbName);

            // Udel mzdy uzivatelem/ownerem databaze

            _SetStatus("Nastavení práv v databázi...");
            // These four statements create the mzdy login only if it is absent, create the
            // matching database user, relink that user to the login with sp_change_users_login
            // Auto_Fix, and add it to db_owner.
            db.ExecuteNonQuery("IF NOT EXISTS (SELECT name FROM master.sys.server_principals WHERE name = 'mzdy') BEGIN CREATE LOGIN mzdy WITH PASSWORD = '<PASSWORD>' END");
            db.ExecuteNonQuery("IF NOT EXISTS (SELECT name FROM sys.database_principals WHERE name = 'mzdy') BEGIN CREATE USER mzdy FOR LOGIN mzdy WITH DEFAULT_SCHEMA = dbo END");
            db.ExecuteNonQuery("EXEC sp_change_users_login 'Auto_Fix','mzdy',null,'<PASSWORD>'");
            db.ExecuteNonQuery("EXEC sp_addrolemember db_owner, mzdy");

            _SetStatus("Extrahování ZIP souboru...");
            DataSource dataSource = null;
            try
            {
                // Any failure opening the ZIP is shown to the user and rethrown wrapped, so the
                // run ends in the logged error path.
                dataSource = new DataSource(_fileName, _heslo);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Zip se nepodařilo rozbalit: " + ex.Message + (ex.InnerException != null ? ex.InnerException.Message : ""));
                throw new Exception("ZIP se nepodařilo rozbalit", ex);

            }

            // Vytvoreni tabulek...
            _SetStatus("Načtení struktury tabulek ...");
            DbTable[] dbTables;
            dbTables = dataSource.DbTablesDescription();

            _pocetTabulek = dbTables.Length;
            _pocetTabulekZprac = 0;
            // Skipped tables are excluded from the row total, so load-phase progress measures only
            // the rows that will actually be read.
            _pocetRadku = dbTables.Where(t => !_skipTables.Contains(t.Name)).Sum(t => t.RowsCount);
            _pocetRadkuZprac = 0;

            // This is only a warning; the import continues with whatever tables were found.
            if (dbTables.Length < 20)
            {

                MessageBox.Show("SQL soubor obsahuje podezřele málo tabulek: " + dbTables.Length);
            }
            // Tables are created one by one on the worker's connection before any data load
            // starts, so the load threads always find their tables present. Progress in this phase
            // counts tables.
            for (int i = 0; i < dbTables.Length; i++)
            {

                if (bWorker.CancellationPending) return true;
                DbTable table = dbTables[i];
                _SetStatus("Vytváření tabulky {0} ({1}. z {2}) ...", table.Name, i, dbTables.Length);
                db.ExecuteNonQuery(table.CreateQuery);

                updateProgress(i, dbTables.Length);

            }

            jobStartTime = DateTime.Now;
            _threadError = null;
            List<Thread> qIm = new List<Thread>();

            for (int i = 0; i < dbTables.Length; i++)
            {
                // On a stop request, running load threads are aborted and removed from the list
                // before the run returns as cancelled.
                if (bWorker.CancellationPending) 
                {
                    while (qIm.Count > 0)
                    {
                        if (qIm[0].IsAlive)
                        {
                            qIm[0].Abort();
                        }
                        qIm.RemoveAt(0);
                    }
                    return true; 
                }
                // This throttles to _maxThreads by scanning the list. The first finished thread
                // found is removed; otherwise the loop waits up to 500 ms on each live thread in
                // turn and rescans.
                while (qIm.Count >= _maxThreads)
                {
                    // pockej na nejstarsi vlakno
                    for (var j = 0; j < qIm.Count; j++)
                    {
                        if (qIm[j].IsAlive == false)
                        {
                            qIm.RemoveAt(j);
                            break;
                        }
                        qIm[j].Join(500);
                    }
                }
                DbTable table = dbTables[i];
                _SetStatus("Nalití tabulky {0} ({1}. z {2}) ...", table.Name, i, dbTables.Length);

                // Skipped tables and tables with zero rows are counted as processed without
                // starting a thread.
                if (_skipTables.Contains(table.Name))
                {
                    _SetStatus("tabulka {0} přeskočena", table.Name);
                    _pocetTabulekZprac++;
                }
                else
                {
                    if(table.RowsCount == 0)
                    {
                        _SetStatus("žádná data pro tabulku {0}", table.Name);
                        _pocetTabulekZprac++;
                        continue;
                    }
                    // When _maxThreads is above 1, each table loads on its own thread through the
                    // exception-catching delegate; otherwise the table loads inline and any
                    // exception propagates directly.
                    if (_maxThreads > 1)
                    {
                        Thread thread = new Thread(DoImportTableDelegate(dataSource, dbName, table));
                        thread.Start();
                        qIm.Add(thread);
                    }
                    else
                    {
                        DoImportTable(dataSource, dbName, table);
                    }
                }
            }
            // Waits for every remaining load thread before checking _threadError, so the count
            // check never runs while rows are still being inserted.
            while (qIm.Count > 0)
            {
                if (qIm[0].IsAlive)
                {
                    qIm[0].Join();
                }
                qIm.RemoveAt(0);
            }
            // The first failing thread's exception is not raised where it occurred; here the
            // stored error is wrapped and ends the run as an error.
            if (_threadError != null)
                throw new Exception("Import tabulky se nezdařil", _threadError);
            jobStartTime = DateTime.Now;
            // Kontrola: pocty radku tabulek                        
            if (!bWorker.CancellationPending)
            {

                _SetStatus("Kontrola počtu záznamů ...");
                bool bDataError = false;
                for (int i = 0; i < dbTables.Length; i++)
                {
                    if (!_skipTables.Contains(dbTables[i].Name))
                    {
                        // Counts rows in every table that is not skipped and compares them with
                        // the RowsCount from the table description.
                        int nRec = db.ExecuteScalar<int>("select count(*) from " + dbTables[i].Name, 0);
                        if (nRec != dbTables[i].RowsCount)
                        {
                            // Mismatches in these three tables are logged but do not trigger the
                            // warning message box.
                            if (dbTables[i].Name != "definice_dw_tisk" && dbTables[i].Name != "dbarch" && dbTables[i].Name != "archiv")
                                bDataError = true;
                            Trace.WriteLine(string.Format("-- {0:s}", DateTime.Now));
                            Trace.TraceError("Počet záznámů pro tabulku " + dbTables[i].Name +
                                " nesouhlasí: má být " + dbTables[i].RowsCount + " je " + nRec);
                            Trace.WriteLine("----");
                        }
                    }

                    updateProgress(i, dbTables.Length);
                }
                if (bDataError)
                {
                    MessageBox.Show("Nesouhlasí počet záznamů v některých tabulkách, více viz log soubor!");
                }
            }
            // Replaces any MSSQLDATETIME row in e_param with the value 'd' in group 13 and removes
            // the AKTUALIZOVAT_Z row.
            db.ExecuteNonQuery("delete from e_param where polozka = 'MSSQLDATETIME'");
            db.ExecuteNonQuery("insert into e_param (polozka, hodnota, skupina) values ('MSSQLDATETIME', 'd', 13)");
            db.ExecuteNonQuery("delete from e_param where polozka = 'AKTUALIZOVAT_Z'");

            // zpracovani portalu - user 
            if (_checkOsCislo)
            {


                // Portal users with a positive os_cislo are rebuilt from pracovnici. Each gets its
                // number as login and the result of Utils.DecodePasswd for that login with 44 as
                // heslo.
                db.ExecuteNonQuery("delete from prtl_users where os_cislo > 0");

                using (IDataReader r = db.ExecuteReader("select os_cislo from pracovnici"))
                {
                    while (r.Read())
                    {
                        decimal os_cislo = r.GetDecimal(0);
                        string login = os_cislo.ToString();
                        string heslo = Utils.DecodePasswd(login, 44);
                        db.ExecuteNonQuery("insert into prtl_users (os_cislo, login, heslo) values (" + login + ",'" + SqlText(login) + "','" + SqlText(heslo) + "')");
                    }
                    r.Close();
                }

            }

            // zpracuj textbox login a os. cislo

            if (!string.IsNullOrWhiteSpace(_osCislo) && !string.IsNullOrWhiteSpace(_login))
            {
                string os_cislo = _osCislo;
                string login = _login;
                string heslo = Utils.DecodePasswd(login, 44);

                if (decimal.TryParse(os_cislo.Trim(), NumberStyles.Number, CultureInfo.InvariantCulture, out decimal osCisloValue))
                {
                    os_cislo = osCisloValue.ToString(CultureInfo.InvariantCulture);
                    // Deleting first makes this a replace: the row for that os_cislo ends up
                    // holding the typed login.
                    db.ExecuteNonQuery("delete from prtl_users where os_cislo = " + os_cislo);
                    db.ExecuteNonQuery("insert into prtl_users (os_cislo, login, heslo) values (" + os_cislo + ",'" + SqlText(login) + "','" + SqlText(heslo) + "')");
                }
            }

            // doplnit prava k roli User - tabulky prv_role_cisel, prv_user_role
            if (_checkRole)
            {

                string roleName = _role;
                if (!string.IsNullOrWhiteSpace(roleName))
                {
                    // The role is looked up by trimmed name; -1 is the not-found value checked
                    // just below.
                    roleName = roleName.Trim();
                    // hledam existenci role
                    int roleId = db.ExecuteScalar("select role_id from prv_role_cisel where role1 = '" + SqlText(roleName) + "'", -1);
                    if (roleId == -1)
                    {
                        // A missing role gets an id one above the current maximum role_id before
                        // it is inserted.
                        roleId = db.ExecuteScalar("select max(role_id) from prv_role_cisel", 0) + 1;
                        // neni role zalozena
                        db.ExecuteNonQuery("insert into prv_role_cisel (role_id, role1) values(" + roleId + ",'" + SqlText(roleName) + "')");

                    }
                    // najdi vsechny uzivatele

                    using (IDataReader r = db.ExecuteReader("select login from prtl_users"))
                    {
                        while (r.Read())
                        {
                            // Every non-blank login in prtl_users, including those just inserted
                            // above, is linked to the role. The count check keeps a repeated run
                            // from adding duplicate prv_user_role rows.
                            string userLogin = r.GetString(0);
                            if (!string.IsNullOrWhiteSpace(userLogin))
                            {
                                userLogin = userLogin.Trim();
                                int roleEx = db.ExecuteScalar("select count(*) from prv_user_role where role_id = " + roleId + " and userna = '" + SqlText(userLogin) + "'", 0);
                                if (roleEx == 0)
                                {
                                    db.ExecuteNonQuery("insert into prv_user_role (role_id, userna, dat_od) values(" + roleId + ",'" + SqlText(userLogin) + "', '1900-01-01 000000')");
                                }
                            }
                        }
                    }

                }
            }

            // This connection and the data source are closed only on the success path; earlier
            // returns and exceptions leave them to the process.
            db.CloseConnection();
            dataSource.Close();

            TimeSpan spotrebovanyCas = DateTime.Now - startTime;
            // Shows total wall time since DoImport started, including all phases, in hh:mm:ss
            // form.
            _SetStatus("Hotovo. Doba trvání: {0:hh\\:mm\\:ss}", spotrebovanyCas);
            return false;
        } //DoImport

        private void updateProgress(int val, int max)
        {
            // Scales to percent times 1000 as an integer. For example, val 7 of max 8 gives 87500,
            // which ProgressChanged divides back to 87.5.
            int xp = (int)(100000 * (float)val / max);
            bWorker.ReportProgress(xp);
        }

        /// <summary>
        /// Deleguje akci importu tabulky do dalsiho vlakna vytvori deleguje
        /// </summary>
        /// <param name="dataSource"></param>
        /// <param name="dbName"></param>
        /// <param name="dbTable"></param>
        /// <returns></returns>
        private ThreadStart DoImportTableDelegate(DataSource dataSource, string dbName, DbTable dbTable)
        {
            // Exceptions are caught and stored instead of escaping the thread, because an
            // unhandled exception on a plain Thread terminates the process. DoImport rethrows the
            // stored error after all threads have joined.
            return () =>
            {
                try
                {
                    DoImportTable(dataSource, dbName, dbTable);
                }
                catch (Exception ex)
                {
                    _threadError = ex;
                }
            };
        }

        /// <summary>
        /// Importuje  jednu tabulku z data souboru
        /// </summary>
        /// <param name="dataSource"></param>
        /// <param name="dbName"></param>
        /// <param name="dbTable"></param>
        /// <exception cref="Exception"></exception>
        private void DoImportTable(DataSource dataSource, string dbName, DbTable dbTable)
        {
            // Each call opens its own Database connection, so concurrent load threads do not share
            // one, and the connection is closed on both the success and exception paths.
            Database db = new Database(rb_db_value);
            db.CreateConnection(dbName);

            try
            {
                if (dbTable.OpenDataFile())
                {
                    string rowData;
                    string q = "";
                    string qq = "";
                    // n counts every data row read, including rows for which CreateInsertString
                    // returns null.
                    int n = 0;                    // pocet radku dane tabulky
                    //------ red dat
                    while (dbTable.ReadNextRowData(out rowData))
                    {
                        n++;
                        // The shared row counter drives overall load progress across all threads.
                        _pocetRadkuZprac++;

                        q = dbTable.CreateInsertString(rowData);
                        if (q != null)
                        {
                            qq += q;
                            // Insert statements are concatenated and sent as one batch once the
                            // text passes 20000 characters or at every 10000th row. For example,
                            // short rows are flushed at 10000, 20000 and so on.
                            if (qq.Length > 20000 || n % 10000 == 0)
                            {
                                db.ExecuteNonQuery(qq);
                                qq = "";
                            }
                            if (n % 10000 == 0)
                            {
                                // Every 10000 rows, the skip set is checked again, so adding the
                                // table name to textBoxSkip and leaving the box stops the rest of
                                // this table's rows. The pending batch is still sent after the
                                // loop.
                                if (_skipTables.Contains(dbTable.Name)) break;
                                _SetStatus("Tabulka {0} - nalito {1} z {2} řádků", dbTable.Name, n, dbTable.RowsCount);
                                updateProgress(_pocetRadkuZprac, _pocetRadku);
                            }
                        }
                    }   // eof while
                    // Sends the final partial batch, which holds the rows after the last flush.
                    if (!String.IsNullOrEmpty(qq))
                        db.ExecuteNonQuery(qq);
                    dbTable.CloseDataFile();
                    _SetStatus("Tabulka {0} nalita", dbTable.Name);
                }
                else
                {
                    _SetStatus("pro tabulku {0} neexistuje soubor s daty", dbTable.Name);
                    Trace.WriteLine(string.Format("-- {0:s}", DateTime.Now));
                    Trace.TraceError(string.Format("pro tabulku {0} neexistuje soubor s daty {1}", dbTable.Name, dbTable.DataFileName));
                    Trace.WriteLine("----");

                    // A missing data file counts the table's expected rows as processed, so the
                    // progress bar can still reach its end.
                    _pocetRadkuZprac += dbTable.RowsCount;
                }
                _pocetTabulekZprac++;
                updateProgress(_pocetRadkuZprac, _pocetRadku);
            }
            catch (Exception)
            { 
                db.CloseConnection();
                throw;
            }
          
            db.CloseConnection();
        }

        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // While an import runs, closing only requests cancellation and keeps the window open;
            // the user must close again once the worker has finished.
            if (bWorker.IsBusy)
            {
                bWorker.CancelAsync();
                e.Cancel = true;
            }


        }

        private void buttonStop_Click(object sender, RoutedEventArgs e)
        {
            if (bWorker.IsBusy)
                bWorker.CancelAsync();
        }

        private void textBoxSkip_LostFocus(object sender, RoutedEventArgs e)
        {
            // Typed names replace the current skip set immediately, even during a load; the group
            // checkboxes are merged in again only on the next import click.
            _skipTables = textBoxSkip.Text.Replace(" ", "").Split(',').Where(t => !String.IsNullOrEmpty(t)).ToHashSet();
        }
    }
}
