// Stand-in for System.ServiceProcess.ServiceController and ServiceControllerStatus: there is no Windows service
// control manager here, the suite's services run under mono-service. A service is installed on this machine when
// the file <ServiceName>.cmdline lies beside the programs: one line, the service program and its arguments (the
// command line the service is registered with). It runs while the process named in the lock file
// <ServiceName>.lock in the temp folder lives (mono-service -l:). Start runs mono-service on that command line in
// the programs' folder and waits for the lock file; Stop sends the process SIGTERM as kill does and waits for its
// end; Continue sends SIGUSR2, mono-service's continue. Another machine can't be reached.
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;

namespace System.ServiceProcess
{
    public enum ServiceControllerStatus
    {
        Stopped = 1, StartPending = 2, StopPending = 3, Running = 4, ContinuePending = 5, PausePending = 6, Paused = 7
    }

    public class ServiceController : Component
    {
        private string serviceName = "", machineName = ".";
        private ServiceControllerStatus status;
        private int stopping;

        [DllImport("libc", SetLastError = true)]
        private static extern int kill(int pid, int sig);

        public string ServiceName { get { return serviceName; } set { serviceName = value; Refresh(); } }

        public string MachineName { get { return machineName; } set { machineName = value; Refresh(); } }

        public ServiceControllerStatus Status
        {
            get
            {
                if (status != 0) return status;
                int Pid = Query();
                return status = Pid == 0 ? ServiceControllerStatus.Stopped : Pid == stopping ? ServiceControllerStatus.StopPending : ServiceControllerStatus.Running;
            }
        }

        public bool CanStop { get { return Status == ServiceControllerStatus.Running; } }

        public bool CanPauseAndContinue { get { return Status == ServiceControllerStatus.Running; } }

        public void Refresh() { status = 0; }

        public void Start()
        {
            string Line = File.ReadAllText(CommandLineFile()).Trim();
            if (Query() != 0) throw new InvalidOperationException(string.Format("Cannot start service {0} on computer '{1}'. An instance of the service is already running.", serviceName, machineName));
            File.Delete(LockFile());
            string Folder = Path.GetDirectoryName(typeof(ServiceController).Assembly.Location);
            using (Process p = Process.Start(new ProcessStartInfo("mono-service", string.Format("-d:\"{0}\" -l:\"{1}\" {2}", Folder, LockFile(), Line)) { UseShellExecute = false }))
                p.WaitForExit();
            // mono-service writes the lock file once it has loaded the service.
            for (int i = 0; Query() == 0; i++)
            {
                if (i == 600) throw new InvalidOperationException(string.Format("Cannot start service {0} on computer '{1}'.", serviceName, machineName));
                Threading.Thread.Sleep(100);
            }
            stopping = 0;
            Refresh();
        }

        public void Stop()
        {
            int Pid = Query();
            if (Pid == 0 || kill(Pid, 15) != 0) throw new InvalidOperationException(string.Format("Cannot stop {0} service on computer '{1}'.", serviceName, machineName));
            stopping = Pid;
            // The service's OnStop runs before its process ends; one that takes longer stays StopPending.
            for (int i = 0; i < 300 && kill(Pid, 0) == 0; i++) Threading.Thread.Sleep(100);
            Refresh();
        }

        public void Continue()
        {
            int Pid = Query();
            if (Pid == 0 || kill(Pid, 12) != 0) throw new InvalidOperationException(string.Format("Cannot resume {0} service on computer '{1}'.", serviceName, machineName));
            Refresh();
        }

        // The id of the service's living process, 0 when it runs not.
        private int Query()
        {
            CommandLineFile();
            int Pid;
            try { int.TryParse(File.ReadAllText(LockFile()).Trim(), out Pid); }
            catch (IOException) { return 0; }
            return Pid > 0 && kill(Pid, 0) == 0 ? Pid : 0;
        }

        private string LockFile() { return Path.Combine(Path.GetTempPath(), serviceName + ".lock"); }

        private string CommandLineFile()
        {
            string m = machineName;
            if (!(m == "." || m == "127.0.0.1" || string.Equals(m, "localhost", StringComparison.OrdinalIgnoreCase) || string.Equals(m, Environment.MachineName, StringComparison.OrdinalIgnoreCase)))
                throw new InvalidOperationException(string.Format("Cannot open Service Control Manager on computer '{0}'. This operation might require other privileges.", m));
            string f = Path.Combine(Path.GetDirectoryName(typeof(ServiceController).Assembly.Location), serviceName + ".cmdline");
            if (!File.Exists(f)) throw new InvalidOperationException(string.Format("Service {0} was not found on computer '{1}'.", serviceName, m));
            return f;
        }
    }
}
