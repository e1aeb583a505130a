using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using System.Windows.Media;
using Microsoft.VisualBasic.CompilerServices;

namespace ObteVio
{
	[DesignerGenerated]
	public class ucCrew : UserControl, IComponentConnector
	{
		private const int cIndentStep = 3;
		private int m_EpisodeIndent;
		private int m_GroupIndent;
		private int m_CreditTypeIndent;
		private int m_rowNum;
		private int m_InCreditCount;
		private System.Xml.XmlDocument m_Doc;
		[AccessedThroughProperty("grdCrew")]
		private Grid _grdCrew;
		private bool _contentLoaded;
		public ucCrew()
		{
			m_EpisodeIndent = 0;
			m_GroupIndent = 0;
			m_CreditTypeIndent = 0;
			m_rowNum = -1;
			m_InCreditCount = 0;
			m_Doc = new System.Xml.XmlDocument();
			m_Doc.XmlResolver = null;
			InitializeComponent();
		}
		public void Clear()
		{
			try
			{
				grdCrew.Children.Clear();
				grdCrew.RowDefinitions.Clear();
				m_EpisodeIndent = 0;
				m_GroupIndent = 0;
				m_CreditTypeIndent = 0;
				m_rowNum = -1;
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}
		public void ShowCrew(string ProfileXML)
		{
			try
			{
				m_Doc.LoadXml(ProfileXML);
				System.Xml.XmlNodeList childNodes = m_Doc.SelectSingleNode("DVD/Credits").ChildNodes;
				string LastCreditType = string.Empty;
				AddHeader(GetCrewCount(childNodes), GetDiscreteCount(childNodes));
				foreach (System.Xml.XmlNode credit in childNodes)
				{
					RowDefinition rowDefinition = new RowDefinition();
					rowDefinition.Height = new GridLength(1.0, GridUnitType.Auto);
					grdCrew.RowDefinitions.Add(rowDefinition);
					m_rowNum = checked(m_rowNum + 1);
					m_InCreditCount = checked(m_InCreditCount + 1);
					checked
					{
						if (Operators.CompareString(credit.Name, "Credit", false) == 0)
						{
							string FirstName = credit.Attributes["FirstName"].Value;
							string MiddleName = credit.Attributes["MiddleName"].Value;
							string LastName = credit.Attributes["LastName"].Value;
							string display = string.Format("{0} {1} {2}", FirstName, MiddleName, LastName).Replace("  ", " ");
							string alt = display;
							string CreditSubtype = credit.Attributes["CreditSubtype"].Value;
							string CreditType = credit.Attributes["CreditType"].Value;
							string CreditedAs = credit.Attributes["CreditedAs"].Value;
							string BirthYear = credit.Attributes["BirthYear"].Value;
							if (Operators.CompareString(BirthYear, "0", false) != 0)
							{
								display = string.Format("{0} ({1})", display, BirthYear);
							}
							if (Operators.CompareString(CreditedAs, string.Empty, false) != 0)
							{
								display += string.Format(" [{0}]", CreditedAs);
							}
							if (Operators.CompareString(CreditType, LastCreditType, false) != 0)
							{
								AddCreditType(CreditType);
								LastCreditType = CreditType;
								m_CreditTypeIndent = cIndentStep;
								m_GroupIndent = 0;
								m_InCreditCount = 0;
							}
							TextBlock txtName = new TextBlock();
							TextBlock txtSubtype = new TextBlock();
							txtName.Padding = new Thickness(0.0, 0.0, 10.0, 0.0);
							txtName.Text = Filler(m_EpisodeIndent, m_GroupIndent, m_CreditTypeIndent) + display + " ";
							txtSubtype.Text = CreditSubtype;
							ContextMenu contextMenu = new ContextMenu();
							MenuItem menuItem = new MenuItem();
							menuItem.Header = string.Format("Lookup {0} in IMDb", alt);
							menuItem.Tag = alt;
							menuItem.Click += ImdbLookup;
							contextMenu.Items.Add(menuItem);
							MenuItem menuItem2 = new MenuItem();
							menuItem2.Header = "Copy crew";
							menuItem2.Click += CopyCrew;
							contextMenu.Items.Add(menuItem2);
							txtName.ContextMenu = contextMenu;
							if (m_InCreditCount % 2 == 1)
							{
								txtName.Background = Brushes.MistyRose;
								txtSubtype.Background = Brushes.MistyRose;
							}
							else
							{
								txtName.Background = Brushes.Azure;
								txtSubtype.Background = Brushes.Azure;
							}
							grdCrew.Children.Add(txtName);
							grdCrew.Children.Add(txtSubtype);
							Grid.SetRow(txtName, m_rowNum);
							Grid.SetRow(txtSubtype, m_rowNum);
							Grid.SetColumn(txtSubtype, 1);
						}
						else
						{
							string type = credit.Attributes["Type"].Value;
							string display = credit.Attributes["Caption"].Value;
							TextBlock tb = new TextBlock();
							tb.FontWeight = FontWeights.Bold;
							if (Operators.CompareString(type, "Group", false) != 0)
							{
								if (Operators.CompareString(type, "Episode", false) != 0)
								{
									if (Operators.CompareString(type, "EndDiv", false) != 0)
									{
										throw new Exception("Unexpected divider Type");
									}
									if (m_GroupIndent > 0)
									{
										m_GroupIndent = m_GroupIndent - cIndentStep;
									}
									else if (m_EpisodeIndent > 0)
									{
										m_EpisodeIndent = 0;
									}
								}
								else
								{
									tb.Background = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#AAC0DF"));
									tb.Text = display;
									m_EpisodeIndent = cIndentStep;
								}
							}
							else
							{
								m_GroupIndent = m_GroupIndent + cIndentStep;
								tb.Background = new SolidColorBrush((Color)ColorConverter.ConvertFromString("#BAD6D5"));
								tb.Text = Filler(m_EpisodeIndent, m_GroupIndent, 0) + display;
							}
							if (Operators.CompareString(tb.Text, string.Empty, false) != 0)
							{
								grdCrew.Children.Add(tb);
								Grid.SetRow(tb, m_rowNum);
								Grid.SetColumnSpan(tb, 2);
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}
		private void CopyCrew(object sender, RoutedEventArgs e)
		{
			try
			{
				string crew = m_Doc.SelectSingleNode("DVD/Credits").OuterXml.Replace("š", "s").Replace("Š", "S").Replace("ž", "z")
					.Replace("Ž", "Z");
				string innerXml = m_Doc.SelectSingleNode("DVD/Title").InnerXml;
				Clipboard.SetText("<?xml version=\"1.0\" encoding=\"ISO-8859-1\"?>\r\n<CrewInformation>" + string.Format("<Title>{0}</Title>", innerXml) + crew + "</CrewInformation>");
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}
		private void ImdbLookup(object sender, RoutedEventArgs e)
		{
			try
			{
				MenuItem menuItem = (MenuItem)sender;
				Process.Start(string.Format("https://www.imdb.com/find?s=nm&q={0}&ref_=nv_sr_sm", Uri.EscapeDataString(Convert.ToString(menuItem.Tag))));
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}
		private void AddCreditType(string CreditType)
		{
			RowDefinition rowDefinition = new RowDefinition();
			rowDefinition.Height = new GridLength(1.0, GridUnitType.Auto);
			grdCrew.RowDefinitions.Add(rowDefinition);
			string Gap = new string(' ', m_EpisodeIndent);
			TextBlock textBlock = new TextBlock();
			textBlock.FontWeight = FontWeights.Bold;
			textBlock.Text = Gap + CreditType;
			grdCrew.Children.Add(textBlock);
			Grid.SetRow(textBlock, m_rowNum);
			m_rowNum = checked(m_rowNum + 1);
		}
		private string Filler(int Episode, int Group, int Type)
		{
			return new string(' ', checked(Episode + Group + Type));
		}
		private void AddHeader(int TotalCount, int DiscreteCount)
		{
			try
			{
				RowDefinition rowDefinition = new RowDefinition();
				rowDefinition.Height = new GridLength(1.0, GridUnitType.Auto);
				grdCrew.RowDefinitions.Add(rowDefinition);
				m_rowNum = checked(m_rowNum + 1);
				TextBlock textBlock = new TextBlock();
				textBlock.HorizontalAlignment = HorizontalAlignment.Center;
				if (TotalCount == DiscreteCount)
				{
					textBlock.Text = string.Format("Crew ({0})", TotalCount);
				}
				else
				{
					textBlock.Text = string.Format("Crew ({0} / {1})", TotalCount, DiscreteCount);
				}
				grdCrew.Children.Add(textBlock);
				Grid.SetColumnSpan(textBlock, 2);
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
		}
		private int GetCrewCount(System.Xml.XmlNodeList NodeList)
		{
			int Count = 0;
			try
			{
				foreach (System.Xml.XmlNode Node in NodeList)
				{
					if (Operators.CompareString(Node.Name, "Credit", false) == 0)
					{
						Count = checked(Count + 1);
					}
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
			return Count;
		}
		private int GetDiscreteCount(System.Xml.XmlNodeList Nodelist)
		{
			List<string> list = new List<string>();
			try
			{
				foreach (System.Xml.XmlNode Node in Nodelist)
				{
					if (Operators.CompareString(Node.Name, "Credit", false) == 0)
					{
						string FirstName = Node.Attributes["FirstName"].Value;
						string MiddleName = Node.Attributes["MiddleName"].Value;
						string LastName = Node.Attributes["LastName"].Value;
						string name = string.Format("{0} {1} {2}", FirstName, MiddleName, LastName).Replace("  ", " ");
						if (!list.Contains(name))
						{
							list.Add(name);
						}
					}
				}
			}
			catch (Exception ex)
			{
				clsError.ShowError(ex);
			}
			return list.Count;
		}
		internal virtual Grid grdCrew
		{
			get
			{
				return _grdCrew;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				_grdCrew = value;
			}
		}
		[DebuggerNonUserCode]
		[GeneratedCode("PresentationBuildTasks", "4.0.0.0")]
		public void InitializeComponent()
		{
			if (!_contentLoaded)
			{
				_contentLoaded = true;
				Uri resourceLocator = new Uri("/ObteVio;component/uccrew.xaml", UriKind.Relative);
				Application.LoadComponent(this, resourceLocator);
			}
		}
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DebuggerNonUserCode]
		[GeneratedCode("PresentationBuildTasks", "4.0.0.0")]
		public void Connect(int connectionId, object target)
		{
			if (connectionId == 1)
			{
				grdCrew = (Grid)target;
				return;
			}
			_contentLoaded = true;
		}
	}
}
