namespace ObteVio
{
    using System;
    using System.CodeDom.Compiler;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Net;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Markup;
    
    
    /// <summary>
    /// winSettings
    /// </summary>
    public class winSettings : System.Windows.Window, IComponentConnector {
        
        #pragma warning disable 1591
        
        [global::System.Runtime.CompilerServices.AccessedThroughPropertyAttribute("txtIpAddress")]
        private System.Windows.Controls.TextBox _txtIpAddress;
        
        [global::System.Runtime.CompilerServices.AccessedThroughPropertyAttribute("txtPortNum")]
        private System.Windows.Controls.TextBox _txtPortNum;
        
        [global::System.Runtime.CompilerServices.AccessedThroughPropertyAttribute("chkAllCovers")]
        private System.Windows.Controls.CheckBox _chkAllCovers;
        
        [global::System.Runtime.CompilerServices.AccessedThroughPropertyAttribute("chkRecalc")]
        private System.Windows.Controls.CheckBox _chkRecalc;
        
        [global::System.Runtime.CompilerServices.AccessedThroughPropertyAttribute("chkAdultRating")]
        private System.Windows.Controls.CheckBox _chkAdultRating;
        
        [global::System.Runtime.CompilerServices.AccessedThroughPropertyAttribute("chkAdultCover")]
        private System.Windows.Controls.CheckBox _chkAdultCover;
        
        [global::System.Runtime.CompilerServices.AccessedThroughPropertyAttribute("chkHideLocalityID")]
        private System.Windows.Controls.CheckBox _chkHideLocalityID;
        
        [global::System.Runtime.CompilerServices.AccessedThroughPropertyAttribute("chkTitleCase")]
        private System.Windows.Controls.CheckBox _chkTitleCase;
        
        [global::System.Runtime.CompilerServices.AccessedThroughPropertyAttribute("chkIncludeLocality")]
        private System.Windows.Controls.CheckBox _chkIncludeLocality;
        
        [global::System.Runtime.CompilerServices.AccessedThroughPropertyAttribute("chkFlagOwned")]
        private System.Windows.Controls.CheckBox _chkFlagOwned;
        
        [global::System.Runtime.CompilerServices.AccessedThroughPropertyAttribute("txtWait")]
        private System.Windows.Controls.TextBox _txtWait;
        
        [global::System.Runtime.CompilerServices.AccessedThroughPropertyAttribute("txtTabs")]
        private System.Windows.Controls.TextBox _txtTabs;
        
        [global::System.Runtime.CompilerServices.AccessedThroughPropertyAttribute("btnOk")]
        private System.Windows.Controls.Button _btnOk;
        
        [global::System.Runtime.CompilerServices.AccessedThroughPropertyAttribute("btnCancel")]
        private System.Windows.Controls.Button _btnCancel;
        
        [global::System.Runtime.CompilerServices.AccessedThroughPropertyAttribute("txtMessage")]
        private System.Windows.Controls.TextBlock _txtMessage;

        #pragma warning restore 1591

        
    	private bool _contentLoaded;
    	
    	/// <summary>
    	/// winSettings
    	/// </summary>
    	public winSettings()
    		: base() {
    		this.Loaded += new System.Windows.RoutedEventHandler(this.winSettings_Loaded);
    		this.InitializeComponent();
    	}
        private void btnCancel_Click(object sender, System.Windows.RoutedEventArgs e) {
            this.DialogResult = new Nullable<bool>(false);
        }

        private void btnOk_Click(object sender, System.Windows.RoutedEventArgs e) {
            try {
                if (Microsoft.VisualBasic.Information.IsNumeric(this.txtWait.Text) && Microsoft.VisualBasic.Information.IsNumeric(this.txtTabs.Text)) {
                    System.Net.IPAddress ip = System.Net.IPAddress.Parse(this.txtIpAddress.Text);
                    if (Microsoft.VisualBasic.Information.IsNumeric(this.txtPortNum.Text)) {
                        clsSettings.PortNum = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(this.txtPortNum.Text);
                        clsSettings.IpAddress = ip.ToString();
                        clsSettings.AllCovers = this.chkAllCovers.IsChecked.Value;
                        clsSettings.RecalcPAL = this.chkRecalc.IsChecked.Value;
                        clsSettings.AdultRatingAllowed = this.chkAdultRating.IsChecked.Value;
                        clsSettings.AdultCoverAllowed = this.chkAdultCover.IsChecked.Value;
                        clsSettings.HideLocalityID = this.chkHideLocalityID.IsChecked.Value;
                        clsSettings.UseTitleCase = this.chkTitleCase.IsChecked.Value;
                        clsSettings.AmazonWait = checked(Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(this.txtWait.Text) * 1000);
                        clsSettings.AmazonTabs = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(this.txtTabs.Text);
                        clsSettings.IncludeLocality = this.chkIncludeLocality.IsChecked.Value;
                        clsSettings.CheckForOwned = this.chkFlagOwned.IsChecked.Value;
                        this.DialogResult = new Nullable<bool>(true);
                    } else {
                       System.Windows.MessageBox.Show("Port number must be numeric!");
                    }
                } else {
                    System.Windows.MessageBox.Show("'Wait seconds' and '# of tabs' must both be numeric!");
                }
            }
            catch(System.FormatException) {
                System.Windows.MessageBox.Show(string.Format("{0} is not a valid IP address", this.txtIpAddress.Text));
            }
            catch(Exception ex) {
                clsError.ShowError(ex);
            }

        }
        /// <summary>
        /// Sets all the control values from the stored settings
        /// </summary>
        private void winSettings_Loaded(object sender, System.Windows.RoutedEventArgs e) {
            try {

                this.txtIpAddress.Text = clsSettings.IpAddress;
                this.txtPortNum.Text = Convert.ToString(clsSettings.PortNum);
                this.chkAllCovers.IsChecked = new Nullable<bool>(clsSettings.AllCovers);
                this.chkRecalc.IsChecked = new Nullable<bool>(clsSettings.RecalcPAL);
                this.chkAdultRating.IsChecked = new Nullable<bool>(clsSettings.AdultRatingAllowed);
                this.chkAdultCover.IsChecked = new Nullable<bool>(clsSettings.AdultCoverAllowed);
                this.chkAdultCover.IsEnabled = clsSettings.AdultRatingAllowed;
                this.chkHideLocalityID.IsChecked = new Nullable<bool>(clsSettings.HideLocalityID);
                this.chkTitleCase.IsChecked = new Nullable<bool>(clsSettings.UseTitleCase);
                this.txtWait.Text = Convert.ToString((clsSettings.AmazonWait / 1000));
                this.txtTabs.Text = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(clsSettings.AmazonTabs);
                this.chkIncludeLocality.IsChecked = new Nullable<bool>(clsSettings.IncludeLocality);
                this.chkFlagOwned.IsChecked = new Nullable<bool>(clsSettings.CheckForOwned);
            }
            catch(Exception ex) {
                clsError.ShowError(ex);
            }
                
        }
        private void chkAdultRating_Checked(object sender, System.Windows.RoutedEventArgs e) {
            this.chkAdultCover.IsEnabled = true;
        }

        private void chkAdultRating_Unchecked(object sender, System.Windows.RoutedEventArgs e) {
            this.chkAdultCover.IsEnabled = false;
        }

        internal virtual System.Windows.Controls.TextBox txtIpAddress {
            get {
                return this._txtIpAddress;
            }
            set {
                this._txtIpAddress = value;
            }
        }

        internal virtual System.Windows.Controls.TextBox txtPortNum {
            get {
                return this._txtPortNum;
            }
            set {
                this._txtPortNum = value;
            }
        }

        internal virtual System.Windows.Controls.CheckBox chkAllCovers {
            get {
                return this._chkAllCovers;
            }
            set {
                this._chkAllCovers = value;
            }
        }

        internal virtual System.Windows.Controls.CheckBox chkRecalc {
            get {
                return this._chkRecalc;
            }
            set {
                this._chkRecalc = value;
            }
        }

        internal virtual System.Windows.Controls.CheckBox chkAdultRating {
            get {
                return this._chkAdultRating;
            }
            set {
                System.Windows.RoutedEventHandler checkedHandler = new System.Windows.RoutedEventHandler(this.chkAdultRating_Checked);
                System.Windows.RoutedEventHandler uncheckedHandler = new System.Windows.RoutedEventHandler(this.chkAdultRating_Unchecked);
                if (this._chkAdultRating != null) {
                    this._chkAdultRating.Checked -= checkedHandler;
                    this._chkAdultRating.Unchecked -= uncheckedHandler;
                }
                this._chkAdultRating = value;
                if (this._chkAdultRating != null) {
                    this._chkAdultRating.Checked += checkedHandler;
                    this._chkAdultRating.Unchecked += uncheckedHandler;
                }
            }
        }

        internal virtual System.Windows.Controls.CheckBox chkAdultCover {
            get {
                return this._chkAdultCover;
            }
            set {
                this._chkAdultCover = value;
            }
        }

        internal virtual System.Windows.Controls.CheckBox chkHideLocalityID {
            get {
                return this._chkHideLocalityID;
            }
            set {
                this._chkHideLocalityID = value;
            }
        }

        internal virtual System.Windows.Controls.CheckBox chkTitleCase {
            get {
                return this._chkTitleCase;
            }
            set {
                this._chkTitleCase = value;
            }
        }

        internal virtual System.Windows.Controls.CheckBox chkIncludeLocality {
            get {
                return this._chkIncludeLocality;
            }
            set {
                this._chkIncludeLocality = value;
            }
        }

        internal virtual System.Windows.Controls.CheckBox chkFlagOwned {
            get {
                return this._chkFlagOwned;
            }
            set {
                this._chkFlagOwned = value;
            }
        }

        internal virtual System.Windows.Controls.TextBox txtWait {
            get {
                return this._txtWait;
            }
            set {
                this._txtWait = value;
            }
        }

        internal virtual System.Windows.Controls.TextBox txtTabs {
            get {
                return this._txtTabs;
            }
            set {
                this._txtTabs = value;
            }
        }

        internal virtual System.Windows.Controls.Button btnOk {
            get {
                return this._btnOk;
            }
            set {
                System.Windows.RoutedEventHandler clickHandler = new System.Windows.RoutedEventHandler(this.btnOk_Click);
                if (this._btnOk != null) {
                    this._btnOk.Click -= clickHandler;
                }
                this._btnOk = value;
                if (this._btnOk != null) {
                    this._btnOk.Click += clickHandler;
                }
            }
        }

        internal virtual System.Windows.Controls.Button btnCancel {
            get {
                return this._btnCancel;
            }
            set {
                System.Windows.RoutedEventHandler clickHandler = new System.Windows.RoutedEventHandler(this.btnCancel_Click);
                if (this._btnCancel != null) {
                    this._btnCancel.Click -= clickHandler;
                }
                this._btnCancel = value;
                if (this._btnCancel != null) {
                    this._btnCancel.Click += clickHandler;
                }
            }
        }

        internal virtual System.Windows.Controls.TextBlock txtMessage {
            get {
                return this._txtMessage;
            }
            set {
                this._txtMessage = value;
            }
        }

        /// <summary>
        /// InitializeComponent
        /// </summary>
        [DebuggerNonUserCodeAttribute()]
        [GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")]
        public void InitializeComponent() {
            if (_contentLoaded) {
                return;
            }
            _contentLoaded = true;
            System.Uri resourceLocater = new System.Uri("/ObteVio;component/winsettings.xaml", System.UriKind.Relative);
            
            #line 1 "..\..\winSettings.xaml"
            System.Windows.Application.LoadComponent(this, resourceLocater);
            
            #line default
            #line hidden
        }
        
        [GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")]
        [EditorBrowsableAttribute(EditorBrowsableState.Never)]
        [DebuggerNonUserCodeAttribute()]
        public void Connect(int connectionId, object target) {
            switch (connectionId)
            {
            case 1:
            this._txtIpAddress = ((System.Windows.Controls.TextBox)(target));
            return;
            case 2:
            this._txtPortNum = ((System.Windows.Controls.TextBox)(target));
            return;
            case 3:
            this._chkAllCovers = ((System.Windows.Controls.CheckBox)(target));
            return;
            case 4:
            this._chkRecalc = ((System.Windows.Controls.CheckBox)(target));
            return;
            case 5:
            this._chkAdultRating = ((System.Windows.Controls.CheckBox)(target));
            
            #line 175 "..\..\winSettings.xaml"
            this._chkAdultRating.Checked += new System.Windows.RoutedEventHandler(this.chkAdultRating_Checked);
            
            #line default
            #line hidden
            
            #line 176 "..\..\winSettings.xaml"
            this._chkAdultRating.Unchecked += new System.Windows.RoutedEventHandler(this.chkAdultRating_Unchecked);
            
            #line default
            #line hidden
            return;
            case 6:
            this._chkAdultCover = ((System.Windows.Controls.CheckBox)(target));
            return;
            case 7:
            this._chkHideLocalityID = ((System.Windows.Controls.CheckBox)(target));
            return;
            case 8:
            this._chkTitleCase = ((System.Windows.Controls.CheckBox)(target));
            return;
            case 9:
            this._chkIncludeLocality = ((System.Windows.Controls.CheckBox)(target));
            return;
            case 10:
            this._chkFlagOwned = ((System.Windows.Controls.CheckBox)(target));
            return;
            case 11:
            this._txtWait = ((System.Windows.Controls.TextBox)(target));
            return;
            case 12:
            this._txtTabs = ((System.Windows.Controls.TextBox)(target));
            return;
            case 13:
            this._btnOk = ((System.Windows.Controls.Button)(target));
            
            #line 200 "..\..\winSettings.xaml"
            this._btnOk.Click += new System.Windows.RoutedEventHandler(this.btnOk_Click);
            
            #line default
            #line hidden
            return;
            case 14:
            this._btnCancel = ((System.Windows.Controls.Button)(target));
            
            #line 202 "..\..\winSettings.xaml"
            this._btnCancel.Click += new System.Windows.RoutedEventHandler(this.btnCancel_Click);
            
            #line default
            #line hidden
            return;
            case 15:
            this._txtMessage = ((System.Windows.Controls.TextBlock)(target));
            return;
            }
            this._contentLoaded = true;
        }
    }
}
