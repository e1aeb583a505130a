/*
 * Main window of a title-search tool that talks to a local service through modCommon.g_Jolie,
 * sending query strings and reading back an HTTP-style status code and raw XML. A search runs on a
 * BackgroundWorker, and the UI thread shows its parsed titles in objList. Picking a title starts a
 * short DispatcherTimer, and on its tick the full profile XML is fetched and handed to the detail
 * controls and the cover view. m_SelectedPid and m_IsAdult are set only by a successful load and
 * reset by ClearAll; the cover checkbox and the cast/crew copy commands read them.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Threading;

namespace ObteVio
{
	public partial class MainWindow : Window
	{
		/// <summary>
		/// Assembly metadata for this executable, used for message-box captions and for locating
		/// the help file next to the assembly.
		/// </summary>
		private static readonly Microsoft.VisualBasic.ApplicationServices.AssemblyInfo AppInfo = new Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(typeof(MainWindow).Assembly);

		/// <summary>
		/// Runs the title query off the UI thread; its results come back through m_TitleList rather
		/// than through the worker's Result.
		/// </summary>
		private BackgroundWorker m_bgw = new BackgroundWorker();
		/// <summary>
		/// True when the loaded profile has a rating starting with Adult or an adult genre; with
		/// m_SelectedPid it decides whether a cover may be shown.
		/// </summary>
		private bool m_IsAdult;
		/// <summary>
		/// Locality copied from the combo box before the worker starts, because DoWork reads this
		/// field instead of touching the control from its thread.
		/// </summary>
		private string m_Locality = string.Empty;
		/// <summary>
		/// Year text captured at search time and passed to objList.Load when the results arrive.
		/// </summary>
		private string m_SearchedYear;
		/// <summary>
		/// Profile ID of the loaded detail view; empty until a load succeeds, which keeps the cover
		/// toggle from loading anything.
		/// </summary>
		private string m_SelectedPid = string.Empty;
		/// <summary>
		/// Single-shot delay between selecting a title and loading it; the ID to load travels in
		/// its Tag.
		/// </summary>
		private DispatcherTimer m_Timer = new DispatcherTimer();
		private int m_totalProfiles;
		/// <summary>
		/// Either "True" or "False" from the checkbox's nullable value, or an empty string if it is
		/// unset; inserted as text into the search query.
		/// </summary>
		private string m_Within;
		/// <summary>
		/// Replaced wholesale by the worker's parse result and read on the UI thread once the
		/// worker completes.
		/// </summary>
		private SortedList<string, TitleEntry> m_TitleList = new SortedList<string, TitleEntry>();
		private DateTime StartTime;

		/// <summary>
		/// Window and worker events are wired before InitializeComponent so that Initialized, which
		/// fires while the XAML loads, is not missed; named controls exist only after that call.
		/// </summary>
		public MainWindow()
		{
			Closing += MainWindow_Closing;
			Initialized += MainWindow_Initialized;
			KeyDown += MainWindow_KeyDown;
			Loaded += MainWindow_Loaded;
			m_bgw.DoWork += m_bgw_DoWork;
			m_bgw.RunWorkerCompleted += m_bgw_RunWorkerCompleted;
			m_Timer.Tick += m_Timer_Tick;

			// This call is required by the designer.
			InitializeComponent();

			mnuExport.Click += mnuExport_Click;
			mnuExit.Click += mnuExit_Click;
			mnuSetting.Click += mnuSetting_Click;
			mnuFeatures.Click += mnuFeatures_Click;
			mnuFilters.Click += mnuFilters_Click;
			mnuTopmost.Checked += mnuTopmost_Checked;
			mnuTopmost.Unchecked += mnuTopmost_Unchecked;
			mnuCopyBoth.Click += mnuCopyBoth_Click;
			mnuCopyCast.Click += mnuCopyCast_Click;
			mnuCopyCrew.Click += mnuCopyCrew_Click;
			mnuHelp.Click += mnuHelp_Click;
			mnuAbout.Click += mnuAbout_Click;
			txtTitle.KeyUp += txtTitle_KeyUp;
			txtYear.GotFocus += txtYear_GotFocus;
			txtYear.PreviewKeyDown += txtYear_PreviewKeyDown;
			txtYear.PreviewMouseUp += txtYear_PreviewMouseUp;
			txtYear.TextChanged += txtYear_TextChanged;
			btnSearch.Click += btnSearch_Click;
			chkCover.Checked += chkCover_Checked;
			chkCover.Unchecked += chkCover_Unchecked;
			chkMulti.Click += chkMulti_Click;
			objList.AdditionalProgress += objList_AdditionalProgress;
			objList.ProgressDone += objList_ProgressDone;
			objList.ProgressProgress += objList_ProgressProgress;
			objList.ProgressStarted += objList_ProgressStarted;
			// Both the result list and the parent-info panel raise TitleSelected with an ID only,
			// and it goes to the one-argument overload, so neither marks the load as a parent.
			objList.TitleSelected += TitleSelected;
			objList.Download += DownloadProfile;
			spFeatures.PreviewMouseWheel += spFeatures_PreviewMouseWheel;
			objParentInfo.TitleSelected += TitleSelected;
			objChildInfo.Download += DownloadProfile;
			txtContribNotes.MouseDown += txtContribNotes_MouseDown;
			txtParent.MouseDown += txtParent_MouseDown;
			imgFront.MouseDown += imgFront_MouseDown;
			cmnuShowBack.Click += cmnuShowBack_Click;
			imgBack.MouseDown += imgBack_MouseDown;
			cmnuShowFront.Click += cmnuShowFront_Click;
			btnAbort.Click += btnAbort_Click;
		}

		/// <summary>
		/// Stops objList's progress run and returns the window to its idle state, the same state
		/// objList_ProgressDone leaves behind.
		/// </summary>
		private void btnAbort_Click(object sender, RoutedEventArgs e)
		{
			objList.AbortProgress();
			brdProgress.Visibility = Visibility.Hidden;
			EnableInput(true);
		}

		/// <summary>
		/// An empty or whitespace title does nothing. Otherwise it clears the old results and
		/// details, locks input and copies the control values into fields before starting the
		/// worker. Input is unlocked again in m_bgw_RunWorkerCompleted.
		/// </summary>
		private void btnSearch_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				// Capture start time
				StartTime = DateTime.Now;

				// Abort additional stuff (HTTPJolie query, image load, reading covers)
				objList.AbortAdditional();

				// Check that we have any input
				if (txtTitle.Text.Trim().Length > 0)
				{
					// Capture the year
					m_SearchedYear = txtYear.Text.Trim();

					// Clear all the GUI elements
					objList.Clear();
					ClearAll();

					// Disable user input while searching
					EnableInput(false);
					mnuCopy.IsEnabled = false;
					txtNumHits.Text = string.Empty;

					// Hide the cover
					HideCover();
					m_SelectedPid = string.Empty;

					// Set globals for background worker
					m_Locality = Convert.ToString(cboLocality.SelectedValue);
					m_Within = chkWithin.IsChecked.ToString();

					// Start the search and whatnot
					m_bgw.RunWorkerAsync(txtTitle.Text);
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		/// <summary>
		/// Reloads the front cover of the profile now shown, but only when one is loaded and it is
		/// either not adult or adult covers are allowed in the settings.
		/// </summary>
		private void chkCover_Checked(object sender, RoutedEventArgs e)
		{
			try
			{
				if (m_SelectedPid.Length > 0)
				{
					if (!m_IsAdult || clsSettings.AdultCoverAllowed)
					{
						LoadCover(m_SelectedPid, false);
					}
					else
					{
						HideCover();
					}
				}
				else
				{
					HideCover();
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		private void chkCover_Unchecked(object sender, RoutedEventArgs e)
		{
			HideCover();
		}

		/// <summary>
		/// Resets every detail control and the per-profile state. The Tags of txtContribNotes and
		/// txtParent are cleared as well, since m_Timer_Tick reads txtParent.Tag to decide whether
		/// to show parent info.
		/// </summary>
		private void ClearAll()
		{
			try
			{
				// Clear the cast & crew
				objCast.Clear();
				objCrew.Clear();

				// Clear the technical controls
				objVideo.Clear();
				objAudio.Clear();
				objSubtitles.Clear();
				objGenres.Clear();
				objMisc.Clear();
				objFeatures.Clear();

				// Hide extra stuff
				objParentInfo.Visibility = Visibility.Collapsed;
				txtContribNotes.Visibility = Visibility.Collapsed;
				txtContribNotes.Tag = string.Empty;

				txtParent.Visibility = Visibility.Collapsed;
				txtParent.Tag = string.Empty;

				expFeatures.Visibility = Visibility.Collapsed;

				// Hide the cover
				HideCover();

				m_SelectedPid = string.Empty;
				m_IsAdult = false;
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		/// <summary>
		/// Hidden, not Collapsed, keeps the image's layout slot, so switching sides does not resize
		/// the cover column.
		/// </summary>
		private void cmnuShowBack_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				imgFront.Visibility = Visibility.Hidden;
				imgBack.Visibility = Visibility.Visible;
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		private void cmnuShowFront_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				imgBack.Visibility = Visibility.Hidden;
				imgFront.Visibility = Visibility.Visible;
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		/// <summary>
		/// Copies cast, crew or both from the selected online profile into the profile that is
		/// current in the receiving application. null means both, true means cast only and false
		/// means crew only. Returns true only when the user confirms and every later step gets a
		/// 200.
		/// </summary>
		private bool ConfirmCopy(bool? IsCast)
		{
			bool ret = false;

			try
			{
				string strXMLCommand;
				TCPResult HResult;
				bool Failed = false;
				string TempPath = System.IO.Path.GetTempPath();
				string LocalPath = string.Empty;
				string LocalName = string.Empty;
				// For example, null gives "castandcrew" and Clear becomes "clearcastandcrew",
				// while true gives "cast" and "clearcast".
				string Operation = !IsCast.HasValue ? "castandcrew" : (IsCast.Value ? "cast" : "crew");
				string Clear = "clear" + Operation;

				// Get local title
				strXMLCommand = "?cmd=\"xml\"&pid=\"current\"&sync=\"now\"";
				HResult = modCommon.g_Jolie.GetResult(strXMLCommand);

				if (HResult.HTTPResult == "200")
				{
					// The current profile's title is read from the DVD/Title element only so the
					// confirmation dialog can name the target.
					LocalName = System.Xml.Linq.XDocument.Parse(HResult.RawData).Element("DVD").Element("Title").Value;
				}
				else if (HResult.HTTPResult == "404")
				{
					// A 404 here means no target profile is selected. Any other status than 200 or
					// 404 is thrown and shown by the catch.
					MessageBox.Show("No receiving profile selected in DVD Profiler!", "ObteVio", MessageBoxButton.OK, MessageBoxImage.Error);
					Failed = true;
				}
				else
				{
					throw new Exception(HResult.Description);
				}

				// ShowDialog returns false when the dialog is cancelled, which skips the whole
				// copy.
				if (!Failed)
				{
					// Have the user choose what kind of copy operation should be made
					ret = new winConfirm { IsCast = IsCast, LocalTitle = LocalName, Owner = this }.ShowDialog().Value;
				}

				if (ret)
				{
					if (!Failed)
					{
						// Create a temporary XML file
						strXMLCommand = string.Format("?cmd=\"xml\"&pid=\"{0}\"&ol=\"true\"&sync=\"now\"", m_SelectedPid);
						// Exports the selected profile as XML so that its file path can be passed
						// to the later setdata command.
						HResult = modCommon.g_Jolie.GetResult(strXMLCommand);

						if (HResult.HTTPResult == "200")
						{
							LocalPath = string.Format("{0}{1}.xml", TempPath, m_SelectedPid);
							// The file is written with code page 1252 and named after the profile
							// ID in the user's temp folder.
							System.IO.File.WriteAllText(LocalPath, HResult.RawData, System.Text.Encoding.GetEncoding(1252));
						}
						else
						{
							Failed = true;
						}
					}

					if (!Failed)
					{
						// "clearcast" or "clearcrew" or "clearcastandcrew"
						strXMLCommand = string.Format("?cmd=\"setdata\"&pid=\"current\"&item=\"{0}\"", Clear);
						// Empties the target list first, so the import that follows replaces the
						// existing entries instead of adding to them.
						HResult = modCommon.g_Jolie.GetResult(strXMLCommand);
						if (HResult.HTTPResult != "200")
						{
							Failed = true;
						}
					}

					// "cast" or "crew" or "castandcrew"
					if (!Failed)
					{
						strXMLCommand = string.Format("?cmd=\"setdata\"&pid=\"current\"&item=\"{0}\"&file=\"{1}\"", Operation, LocalPath);
						HResult = modCommon.g_Jolie.GetResult(strXMLCommand);
						if (HResult.HTTPResult != "200")
						{
							Failed = true;
						}
					}

					// Delete the temporary file, if it was written
					if (LocalPath != string.Empty)
					{
						// LocalPath is set only after the export succeeded, so the file is deleted
						// whether the later clear or import steps succeeded or failed.
						System.IO.File.Delete(LocalPath);
					}

					// A failed export, clear or import turns the result into false even though the
					// user confirmed.
					if (Failed)
					{
						ret = false;
					}
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}

			return ret;
		}

		/// <summary>
		/// Locks or unlocks the main input panel and the result list together.
		/// </summary>
		private void EnableInput(bool Enable)
		{
			try
			{
				wrpMain.IsEnabled = Enable;
				objList.IsEnabled = Enable;
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		/// <summary>
		/// The file's bytes are copied into a MemoryStream before decoding, so the image holds no
		/// handle on the file and LoadCover can delete the temp file right afterwards.
		/// </summary>
		private System.Windows.Media.Imaging.BitmapImage GetBitmapImage(string Path)
		{
			System.Windows.Media.Imaging.BitmapImage ret = null;

			try
			{
				System.IO.MemoryStream ms = new System.IO.MemoryStream();

				ret = new System.Windows.Media.Imaging.BitmapImage();
				byte[] bytes = System.IO.File.ReadAllBytes(Path);
				ms.Write(bytes, 0, bytes.Length);
				ms.Position = 0;

				ret.BeginInit();
				ret.StreamSource = ms;
				ret.EndInit();
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}

			return ret;
		}

		/// <summary>
		/// Setting the cover column to Auto with nothing visible in it lets the column shrink away.
		/// </summary>
		private void HideCover()
		{
			try
			{
				imgFront.Source = null;
				imgFront.Visibility = Visibility.Collapsed;
				imgBack.Source = null;
				imgBack.Visibility = Visibility.Collapsed;
				colDefCover.Width = new GridLength(0, GridUnitType.Auto);
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		/// <summary>
		/// Asks the service to write both cover images into clsSettings.TempFolder, shows the
		/// requested side and then deletes the files.
		/// </summary>
		private void LoadCover(string Pid, bool UseBackCover)
		{
			try
			{
				// The service names the files itself. Below they are expected as the ID followed
				// by "f.jpg" for the front and "b.jpg" for the back.
				string strXMLCommand = string.Format("?cmd=\"covers\"&pid=\"{0}\"&ol=\"true\"&file=\"{1}\"", Pid, clsSettings.TempFolder);
				TCPResult HResult = modCommon.g_Jolie.GetResult(strXMLCommand);

				// A 200 loads both sides. A 400 is taken to mean no cover and shows the bundled
				// placeholder image on the front.
				if (HResult.HTTPResult == "200")
				{
					string strTempFront = clsSettings.TempFolder + Pid + "f.jpg";
					string strTempBack = clsSettings.TempFolder + Pid + "b.jpg";

					imgFront.Source = GetBitmapImage(strTempFront);
					imgBack.Source = GetBitmapImage(strTempBack);

					// The side that is not requested is Hidden rather than Collapsed, so the
					// context menu can swap sides without changing the layout.
					if (UseBackCover)
					{
						imgBack.Visibility = Visibility.Visible;
						imgFront.Visibility = Visibility.Hidden;
					}
					else
					{
						imgFront.Visibility = Visibility.Visible;
						imgBack.Visibility = Visibility.Hidden;
					}

					// Clean up temp files
					if (System.IO.File.Exists(strTempFront))
					{
						System.IO.File.Delete(strTempFront);
					}

					if (System.IO.File.Exists(strTempBack))
					{
						System.IO.File.Delete(strTempBack);
					}
				}
				else if (HResult.HTTPResult == "400")
				{
					// No cover available
					imgFront.Source = new System.Windows.Media.Imaging.BitmapImage(new Uri("pack://application:,,,/Resources/NoImage.jpg"));
					imgFront.Visibility = Visibility.Visible;
				}
				else
				{
					// Any other status is reported with the service's own description.
					MessageBox.Show("I'm sorry! Something went wrong while\r\nHTTPJolie was trying to get the cover:\r\n\r\n" + HResult.Description, "ObteVio", MessageBoxButton.OK, MessageBoxImage.Error);
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		/// <summary>
		/// Fills the locality combo box in the order clsLocalities provides and selects the first
		/// entry, which is also what Escape resets it to.
		/// </summary>
		private void LoadLocalities()
		{
			try
			{
				foreach (string strLocality in clsLocalities.Localities)
				{
					cboLocality.Items.Add(strLocality);
					// A separator is inserted right after this entry, dividing the list into two
					// groups.
					if (strLocality == "United Kingdom")
					{
						cboLocality.Items.Add(new Separator());
					}
				}

				cboLocality.SelectedIndex = 0;
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		/// <summary>
		/// Persists settings, features and window position; any error is shown, and the window
		/// still closes.
		/// </summary>
		private void MainWindow_Closing(object sender, CancelEventArgs e)
		{
			try
			{
				clsSettings.Save();
				clsFeatures.Save();
				clsWindowPosition.SaveWindowPos(this);
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		/// <summary>
		/// Holding Shift while the window is being created sets clsSettings.StartedWithShift.
		/// </summary>
		private void MainWindow_Initialized(object sender, EventArgs e)
		{
			if ((Keyboard.Modifiers & ModifierKeys.Shift) == ModifierKeys.Shift)
			{
				clsSettings.StartedWithShift = true;
			}
		}

		/// <summary>
		/// Escape always moves focus to the title box. The first press clears the title; a press
		/// with the title already empty resets the within flag, locality and year.
		/// </summary>
		private void MainWindow_KeyDown(object sender, KeyEventArgs e)
		{
			try
			{
				if (e.Key == Key.Escape)
				{
					txtTitle.Focus();
					if (txtTitle.Text == string.Empty)
					{
						chkWithin.IsChecked = false;
						cboLocality.SelectedIndex = 0;
						txtYear.Text = string.Empty;
					}
					else
					{
						txtTitle.Text = string.Empty;
					}
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		/// <summary>
		/// Loads the stored settings and window position, then checks the service before enabling
		/// any input. Input is enabled only when the version check passes.
		/// </summary>
		private void MainWindow_Loaded(object sender, RoutedEventArgs e)
		{
			try
			{
				Version MinVersion = new Version(1, 30);

				// Load settings
				clsSettings.Load();
				clsFeatures.Load();
				clsWindowPosition.SetWindowPos(this);

				// Check that HTTPJolie is installed
				Version JolieVersion = modCommon.g_Jolie.Ping();
				// Versions compare field by field: 1.30 or 1.45 passes, but 1.2 fails because its
				// minor part 2 is less than 30.
				if (JolieVersion >= MinVersion)
				{
					// Load the stuff in the GUI
					EnableInput(true);
					LoadLocalities();
					txtTitle.Focus();
				}
				else if (JolieVersion > new Version(0, 0))
				{
					// A nonzero but too-old version gets a warning and the window closes.
					MessageBox.Show("HTTPJolie version " + JolieVersion.ToString() + " found. Version " + MinVersion.ToString() + " or later needed.", AppInfo.ProductName, MessageBoxButton.OK, MessageBoxImage.Warning);
					Close();
				}
				else
				{
					// Version 0.0 is treated as no contact. The user sees the stored connection
					// error, can fix the settings, and the window then closes.
					MessageBox.Show("No contact with HTTPJolie!\r\nCheck the settings and make sure that\r\nHTTPJolie is installed and enabled!\r\n\r\n(Error: " + modCommon.g_ConnectionError + ")", AppInfo.ProductName, MessageBoxButton.OK, MessageBoxImage.Warning);
					new winSettings().ShowDialog();
					Close();
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		private void mnuExport_Click(object sender, RoutedEventArgs e)
		{
			objList.ExportToXML();
		}

		private void mnuFeatures_Click(object sender, RoutedEventArgs e)
		{
			new winFeatures().ShowDialog();
		}

		private void mnuFilters_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				// Filters are reapplied only when the dialog returns true.
				if (new winFilter { Owner = this }.ShowDialog() == true)
				{
					objList.ApplyFilters();
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		/// <summary>
		/// Loads the full profile for the ID stored in the timer's Tag and feeds its XML to the
		/// detail controls.
		/// </summary>
		private void m_Timer_Tick(object sender, EventArgs e)
		{
			try
			{
				// Stopping first makes the timer single-shot; TitleSelected starts it again for
				// the next selection.
				m_Timer.Stop();

				// Tag is read when the timer fires, so if another selection arrives first, the
				// later ID is the one loaded.
				string Pid = Convert.ToString(m_Timer.Tag);

				string strXMLCommand = string.Format("?cmd=\"xml\"&pid=\"{0}\"&ol=\"true\"&sync=\"now\"&pers=\"true\"", Pid);
				TCPResult HResult = modCommon.g_Jolie.GetResult(strXMLCommand);

				// A 200 loads the profile. A 417 is treated as a profile with no data and clears
				// everything; any other status is reported to the user.
				if (HResult.HTTPResult == "200")
				{
					// A simple substring check of the raw XML; adult genres are added further
					// down.
					bool IsAdult = HResult.RawData.Contains("<Rating>Adult");

					// Clear the tabs
					objCast.Clear();
					objCrew.Clear();

					// Load the XML document
					System.Xml.XmlDocument objXML = new System.Xml.XmlDocument();
					objXML.LoadXml(HResult.RawData);

					// Cast & crew
					objCast.ShowCast(HResult.RawData);
					objCrew.ShowCrew(HResult.RawData);

					// Technical info
					bool boolCanLoadMediaTypes = Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(objXML.SelectSingleNode("DVD/MediaTypes/DVD").InnerText);

					// Each detail control gets its own section of the XML. objVideo also receives
					// the text of DVD/MediaTypes/DVD converted to a Boolean.
					objAudio.Load(objXML.SelectSingleNode("DVD/Audio"));
					objSubtitles.Load(objXML.SelectSingleNode("DVD/Subtitles"));
					objVideo.Load(objXML.SelectSingleNode("DVD/Format"), boolCanLoadMediaTypes);
					objGenres.Load(objXML.SelectSingleNode("DVD/Genres"));
					objStudios.Load(objXML.SelectSingleNode("DVD/Studios"));

					// IsAdult is final only after the genres have loaded, which is why the cover
					// decision comes after this point.
					if (objGenres.HasAdultGenre)
					{
						IsAdult = true;
					}

					objFeatures.Load(objXML.SelectSingleNode("DVD/Features"));

					objChildInfo.Load(objXML.SelectSingleNode("DVD"));
					objDiscs.Load(objXML.SelectSingleNode("DVD"));
					objMisc.Load(objXML.SelectSingleNode("DVD"));

					// Load the cover
					if (chkCover.IsChecked == true)
					{
						if (!IsAdult || clsSettings.AdultCoverAllowed)
						{
							LoadCover(Pid, false);
						}
						else
						{
							HideCover();
						}
					}
					else
					{
						HideCover();
					}

					// Parent
					if (Convert.ToString(txtParent.Tag) != string.Empty)
					{
						// txtParent.Tag is non-empty here only when TitleSelected was called with
						// IsParent, because ClearAll emptied it. This check must run before the
						// Tag is overwritten with this profile's own parent below.
						objParentInfo.Load(objXML, objList.SelectedID);
						objParentInfo.Visibility = Visibility.Visible;
					}

					// Contribution notes
					txtContribNotes.Visibility = Visibility.Visible;
					// The ID stored here is what the contribution-notes link opens.
					txtContribNotes.Tag = Pid;

					// Features
					expFeatures.Visibility = Visibility.Visible;

					// Check if parent
					string strParent = objXML.SelectSingleNode("DVD/BoxSet/Parent").InnerText;
					// An empty DVD/BoxSet/Parent means the profile is not part of a box set, and
					// the parent link stays collapsed.
					if (strParent != string.Empty)
					{
						txtParent.Visibility = Visibility.Visible;
						txtParent.Tag = strParent;
					}

					mnuCopy.IsEnabled = true;

					// These are assigned last, so a failure earlier in the load leaves them at the
					// values ClearAll set.
					m_SelectedPid = Pid;
					m_IsAdult = IsAdult;
				}
				else if (HResult.HTTPResult == "417")
				{
					// No value - no cast & crew
					ClearAll();
				}
				else
				{
					MessageBox.Show("I'm sorry! Something went wrong while\r\nHTTPJolie was trying to get the cast & crew:\r\n\r\n" + HResult.Description, "ObteVio", MessageBoxButton.OK, MessageBoxImage.Error);
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		/// <summary>
		/// Signature used to re-invoke objList_AdditionalProgress on the UI thread.
		/// </summary>
		private delegate void objList_AdditionalDelegate(int Index);

		/// <summary>
		/// Can be raised from a non-UI thread while covers are read. It marshals itself onto the
		/// dispatcher and then shows, for example, "3 / 20 profiles".
		/// </summary>
		private void objList_AdditionalProgress(int Index)
		{
			try
			{
				// This function is used when reading covers
				if (!Dispatcher.CheckAccess())
				{
					// Invoke blocks the calling thread until the text is updated.
					Dispatcher.Invoke(new objList_AdditionalDelegate(objList_AdditionalProgress), new object[] { Index });
				}
				else
				{
					txtNumHits.Text = $"{Index} / {objList.NumTitles} profiles";
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		/// <summary>
		/// Shows the final count, such as "12 profiles.", or "No profiles." for zero, then hides
		/// the progress panel and unlocks input.
		/// </summary>
		private void objList_ProgressDone()
		{
			if (objList.NumTitles > 0)
			{
				txtNumHits.Text = $"{objList.NumTitles} profiles.";
			}
			else
			{
				txtNumHits.Text = "No profiles.";
			}

			brdProgress.Visibility = Visibility.Hidden;
			EnableInput(true);
		}

		/// <summary>
		/// Uses the total stored by objList_ProgressStarted; for example, index 5 of 20 shows "5 of
		/// 20".
		/// </summary>
		private void objList_ProgressProgress(int Index)
		{
			txtProgress.Text = string.Format("{0} of {1}", Index, m_totalProfiles);
		}

		/// <summary>
		/// Stores the total for later progress updates, shows the progress panel and locks input
		/// until ProgressDone or Abort.
		/// </summary>
		private void objList_ProgressStarted(int TotalProfiles)
		{
			try
			{
				m_totalProfiles = TotalProfiles;
				txtProgress.Text = string.Format("{0} profiles", TotalProfiles);

				brdProgress.Visibility = Visibility.Visible;
				EnableInput(false);
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		private void spFeatures_PreviewMouseWheel(object sender, MouseWheelEventArgs e)
		{
			try
			{
				// A standard wheel notch has a Delta of 120, which scrolls 40 units; a positive
				// Delta, rolling up, reduces the offset.
				svFeatures.ScrollToVerticalOffset(svFeatures.VerticalOffset - e.Delta / 3.0);
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		private void TitleSelected(string ID)
		{
			TitleSelected(ID, false);
		}

		/// <summary>
		/// Clears the view at once and defers the actual load by 50 ms to m_Timer_Tick.
		/// </summary>
		private void TitleSelected(string ID, bool IsParent)
		{
			try
			{
				ClearAll();

				if (IsParent)
				{
					// Marking the ID here makes the tick show the parent-info panel for this load.
					txtParent.Tag = ID;
				}

				m_Timer.Interval = new TimeSpan(0, 0, 0, 0, 50);
				m_Timer.Tag = ID;
				m_Timer.Start();
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		/// <summary>
		/// Opens the contribution-notes web page for the loaded profile ID in the default browser;
		/// nothing happens before a profile has loaded.
		/// </summary>
		private void txtContribNotes_MouseDown(object sender, MouseButtonEventArgs e)
		{
			try
			{
				string Pid = Convert.ToString(txtContribNotes.Tag);

				if (Pid != string.Empty)
				{
					Process.Start("http://www.invelos.com/Forums.aspx?task=contributionnotes&type=DVD&ProfileUPC=" + Pid);
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		/// <summary>
		/// The Tag holds the parent ID that the last load found, so a click loads that parent in
		/// parent mode.
		/// </summary>
		private void txtParent_MouseDown(object sender, MouseButtonEventArgs e)
		{
			TitleSelected(Convert.ToString(txtParent.Tag), true);
		}

		/// <summary>
		/// Enter in the title box runs the same search as the button.
		/// </summary>
		private void txtTitle_KeyUp(object sender, KeyEventArgs e)
		{
			if (e.Key == Key.Return)
			{
				btnSearch_Click(btnSearch, null);
			}
		}

		private void txtYear_GotFocus(object sender, RoutedEventArgs e)
		{
			txtYear.SelectAll();
		}

		/// <summary>
		/// Handling Escape here clears only the year and stops the window's KeyDown handler from
		/// also acting on it.
		/// </summary>
		private void txtYear_PreviewKeyDown(object sender, KeyEventArgs e)
		{
			try
			{
				if (e.Key == Key.Escape)
				{
					txtYear.Text = "";
					txtYear.SelectAll();
					e.Handled = true;
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		private void txtYear_PreviewMouseUp(object sender, MouseButtonEventArgs e)
		{
			txtYear.SelectAll();
		}

		/// <summary>
		/// Any text that is not numeric is replaced by the value of its leading digits.
		/// </summary>
		private void txtYear_TextChanged(object sender, TextChangedEventArgs e)
		{
			try
			{
				// Prevent non-numerical input
				if (txtYear.Text.Trim() != string.Empty && !Microsoft.VisualBasic.Information.IsNumeric(txtYear.Text))
				{
					// Val reads up to the first character that is not part of a number: "19a8"
					// becomes "19", and "abc" becomes "0".
					txtYear.Text = Microsoft.VisualBasic.Conversion.Val(txtYear.Text).ToString();
					// Selection positions past the end are clamped, so this places the caret after
					// the last digit.
					txtYear.SelectionStart = 9999;
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		private void mnuAbout_Click(object sender, RoutedEventArgs e)
		{
			new winAbout().ShowDialog();
		}

		/// <summary>
		/// The three copy commands differ only in the nullable flag, and their result is ignored.
		/// </summary>
		private void mnuCopyBoth_Click(object sender, RoutedEventArgs e)
		{
			ConfirmCopy(null);
		}

		private void mnuCopyCast_Click(object sender, RoutedEventArgs e)
		{
			ConfirmCopy(true);
		}

		private void mnuCopyCrew_Click(object sender, RoutedEventArgs e)
		{
			ConfirmCopy(false);
		}

		private void mnuExit_Click(object sender, RoutedEventArgs e)
		{
			Close();
		}

		private void mnuHelp_Click(object sender, RoutedEventArgs e)
		{
			try
			{
				Process.Start(AppInfo.DirectoryPath + "\\ObteVio.chm");
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		private void mnuSetting_Click(object sender, RoutedEventArgs e)
		{
			new winSettings().ShowDialog();
		}

		private void mnuTopmost_Checked(object sender, RoutedEventArgs e)
		{
			Topmost = true;
		}

		private void mnuTopmost_Unchecked(object sender, RoutedEventArgs e)
		{
			Topmost = false;
		}

		/// <summary>
		/// Runs on the worker thread and uses only fields copied beforehand plus the title passed
		/// as the argument.
		/// </summary>
		private void m_bgw_DoWork(object sender, DoWorkEventArgs e)
		{
			try
			{
				// The combo box offers "Any", but the query is sent "All" in its place.
				if (m_Locality == "Any")
				{
					m_Locality = "All";
				}

				// Clear the title list if there were titles there before
				m_TitleList.Clear();

				// The title goes into the query string as typed.
				string Title = Convert.ToString(e.Argument);

				string strXMLCommand = string.Format("?cmd=\"titles\"&search=\"{0}\"&ol=\"true\"&loc=\"{1}\"&original=\"true\"&within=\"{2}\"&nomedia=\"true\"", Title, m_Locality, m_Within);
				TCPResult HResult = modCommon.g_Jolie.GetResult(strXMLCommand);

				if (HResult.HTTPResult == "200" && !string.IsNullOrEmpty(HResult.RawData))
				{
					// A 200 with an empty body is handled like a failure, so m_TitleList stays
					// empty and the list is cleared on completion.
					m_TitleList = clsParser.Parse(HResult.RawData);
				}
				else
				{
					MessageBox.Show("I'm sorry! Something went wrong while\r\nHTTPJolie was trying to find matching titles:\r\n\r\n" + HResult.Description, "ObteVio", MessageBoxButton.OK, MessageBoxImage.Error);
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		/// <summary>
		/// Back on the UI thread: shows the parsed titles or clears the list, then updates the
		/// count and unlocks input.
		/// </summary>
		private void m_bgw_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
		{
			try
			{
				// Show the titles
				if (m_TitleList.Count > 0)
				{
					objList.Load(m_TitleList, m_SearchedYear);
				}
				else
				{
					objList.Clear();
				}

				// Done!
				objList_ProgressDone();

				EnableInput(true);
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		/// <summary>
		/// Asks the service to add the given profile; only a status other than 200 is reported.
		/// </summary>
		private void DownloadProfile(string PID)
		{
			try
			{
				string strXMLCommand = string.Format("?cmd=\"add\"&pid=\"{0}\"", PID);
				TCPResult HResult = modCommon.g_Jolie.GetResult(strXMLCommand);

				if (HResult.HTTPResult != "200")
				{
					MessageBox.Show("Download failed!\r\n" + HResult.Description, "ObteVio", MessageBoxButton.OK, MessageBoxImage.Warning);
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		/// <summary>
		/// A double click, with ClickCount of 2 or more, opens the current front image in a larger
		/// modal window.
		/// </summary>
		private void imgFront_MouseDown(object sender, MouseButtonEventArgs e)
		{
			try
			{
				if (e.ClickCount > 1)
				{
					winLargeImage w = new winLargeImage((System.Windows.Media.Imaging.BitmapImage)imgFront.Source);
					w.Title = "Front cover";
					w.ShowDialog();
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		private void imgBack_MouseDown(object sender, MouseButtonEventArgs e)
		{
			try
			{
				if (e.ClickCount > 1)
				{
					winLargeImage w = new winLargeImage((System.Windows.Media.Imaging.BitmapImage)imgBack.Source);
					w.Title = "Back cover";
					w.ShowDialog();
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}

		/// <summary>
		/// Multi-select follows the checkbox.
		/// </summary>
		private void chkMulti_Click(object sender, RoutedEventArgs e)
		{
			objList.MultiSelect = chkMulti.IsChecked.Value;
		}
	}
}
