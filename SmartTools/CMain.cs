using System;
using System.Windows.Forms;
using System.Reflection;
using System.IO.Pipes;
using System.Runtime.InteropServices;
using System.Text;

namespace SmartTools {
    //the application entry point of this app
    public class CMain {
        #region methods and functions
        static string PluginName = "";
        static string ThisGuid = "";
        static bool bStartup = false;
        static bool bPopup = false;
        private static CMainForm _MainForm;
        static System.Threading.EventWaitHandle ThisEWH; //event wait handle to detect other instances
        static NamedPipeServerStream PipeServer; //pipe server: for client messages
        static NamedPipeClientStream PipeClient; //pipe client: for client messages
        static byte[] MessageBuffer; //used by the pipe server

        [STAThread]
        static void Main(String[] args) {
            string strCmdLine = "";
            bool bIsYourOnlyCopy = false;

            //get the application GUID (defined in AssemblyInfo.cs)
            ThisGuid = ((GuidAttribute)(Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(GuidAttribute), false)[0])).Value;

            //get all command-line arguments and bring them onto one string variable
            foreach (string item in args) {
                strCmdLine = strCmdLine + item + " ";
            }

            //command-line parsing
            args = strCmdLine.Split(new string[] { "/" }, StringSplitOptions.RemoveEmptyEntries);
            foreach (string item in args) {
                if (item.ToLower().StartsWith("startup")) {
                    bStartup = true;
                }

                if (item.ToLower().StartsWith("show")) {
                    bPopup = true;
                    PluginName = item.Substring(5).Trim();
                }
            }

            //detect other instances by using the wait handle and the GUID, then enable pipes
            ThisEWH = new System.Threading.EventWaitHandle(false, System.Threading.EventResetMode.AutoReset, ThisGuid, out bIsYourOnlyCopy);

            if (bIsYourOnlyCopy) { //server/receiver
                Application.EnableVisualStyles();
                Application.SetCompatibleTextRenderingDefault(false);

                _MainForm = new CMainForm(bStartup, bPopup);
                _MainForm.ShowPluginName = PluginName;
                
                PipeServer = new NamedPipeServerStream(ThisGuid, PipeDirection.In, 1, PipeTransmissionMode.Byte, PipeOptions.Asynchronous);
                PipeServer.BeginWaitForConnection(new AsyncCallback(MessageReceived), DateTime.Now.Ticks);

                Application.Run(_MainForm);
            } else { //client/sender
                bStartup = false;

                PipeClient = new NamedPipeClientStream(".", ThisGuid, PipeDirection.Out, PipeOptions.Asynchronous);
                PipeClient.Connect(1000);
                byte[] sndMessage = Encoding.UTF8.GetBytes(PluginName);
                PipeClient.BeginWrite(sndMessage, 0, sndMessage.Length, new AsyncCallback(MessageSent), DateTime.Now.Ticks);
            }
        }

        //the callback handle for the pipe server; show the main window if a client/sender is asking
        public static void MessageReceived(IAsyncResult Result) {
            MessageBuffer = new byte[255];
            PipeServer.EndWaitForConnection(Result);
            PipeServer.Read(MessageBuffer, 0, 255);
            PluginName = Encoding.UTF8.GetString(MessageBuffer, 0, MessageBuffer.Length).Trim(new char[] { '\0' });
            PipeServer.Close();

            PipeServer = new NamedPipeServerStream(ThisGuid, PipeDirection.In, 1, PipeTransmissionMode.Byte, PipeOptions.Asynchronous);
            PipeServer.BeginWaitForConnection(new AsyncCallback(MessageReceived), DateTime.Now.Ticks);

            _MainForm.Popup(PluginName);
        }

        //the callback function for the pipe client to send data to the client
        static void MessageSent(IAsyncResult Result) {
            PipeClient.EndWrite(Result);
            PipeClient.Flush();
            PipeClient.Close();
            PipeClient.Dispose();
        }
        #endregion
    }
}
