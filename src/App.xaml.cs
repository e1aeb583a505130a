/*
 * Starts the WPF program. Main builds the Application, and InitializeComponent points StartupUri
 * at MainWindow.xaml. Run then opens that window and processes UI messages on the calling STA
 * thread until the application shuts down.
 */
namespace ObteVio {
    using System;
    using System.Diagnostics;
    using System.Windows;
    
    
    /// <summary>
    /// Application
    /// </summary>
    public class Application : System.Windows.Application {
        
        /// <summary>
        /// Each read builds a fresh AssemblyInfo over the assembly that defines this class, so
        /// version and product details come from its metadata.
        /// </summary>
        internal Microsoft.VisualBasic.ApplicationServices.AssemblyInfo Info {
            [global::System.Diagnostics.DebuggerHiddenAttribute()]
            get {
                return new Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(typeof(Application).Assembly);
            }
        }
        /// <summary>
        /// InitializeComponent
        /// </summary>
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")]
        public void InitializeComponent() {
            this.StartupUri = new System.Uri("MainWindow.xaml", System.UriKind.Relative);
        }
        
        /// <summary>
        /// Application Entry Point.
        /// </summary>
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.STAThreadAttribute()]
        public static void Main() {
            ObteVio.Application app = new ObteVio.Application();
            // Must come before Run, because Run reads StartupUri to decide which window to open
            // first.
            app.InitializeComponent();
            app.Run();
        }
    }
}
