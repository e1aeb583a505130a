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
				ProjectData.SetProjectError(ex);
				Exception e = ex;
				clsError.ShowError(e);
				ProjectData.ClearProjectError();
			}
		}
		public void ShowCrew(string ProfileXML)
		{
			try
			{
				m_Doc.LoadXml(ProfileXML);
				System.Xml.XmlNodeList childNodes = m_Doc.SelectSingleNode("DVD/Credits").ChildNodes;
				string value = string.Empty;
				AddHeader(GetCrewCount(childNodes), GetDiscreteCount(childNodes));
				foreach (System.Xml.XmlNode xmlNode in childNodes)
				{
					RowDefinition rowDefinition = new RowDefinition();
					rowDefinition.Height = new GridLength(1.0, GridUnitType.Auto);
					grdCrew.RowDefinitions.Add(rowDefinition);
					m_rowNum = checked(m_rowNum + 1);
					m_InCreditCount = checked(m_InCreditCount + 1);
					checked
					{
						if (Operators.CompareString(xmlNode.Name, "Credit", false) == 0)
						{
							string value2 = xmlNode.Attributes["FirstName"].Value;
							string value3 = xmlNode.Attributes["MiddleName"].Value;
							string value4 = xmlNode.Attributes["LastName"].Value;
							string text = string.Format("{0} {1} {2}", value2, value3, value4).Replace("  ", " ");
							string text2 = text;
							string value5 = xmlNode.Attributes["CreditSubtype"].Value;
							string value6 = xmlNode.Attributes["CreditType"].Value;
							string value7 = xmlNode.Attributes["CreditedAs"].Value;
							string value8 = xmlNode.Attributes["BirthYear"].Value;
							if (Operators.CompareString(value8, "0", false) != 0)
							{
								text = string.Format("{0} ({1})", text, value8);
							}
							if (Operators.CompareString(value7, string.Empty, false) != 0)
							{
								text += string.Format(" [{0}]", value7);
							}
							if (Operators.CompareString(value6, value, false) != 0)
							{
								AddCreditType(value6);
								value = value6;
								m_CreditTypeIndent = 3;
								m_GroupIndent = 0;
								m_InCreditCount = 0;
							}
							TextBlock textBlock = new TextBlock();
							TextBlock textBlock2 = new TextBlock();
							textBlock.Padding = new Thickness(0.0, 0.0, 10.0, 0.0);
							textBlock.Text = Filler(m_EpisodeIndent, m_GroupIndent, m_CreditTypeIndent) + text + " ";
							textBlock2.Text = value5;
							ContextMenu contextMenu = new ContextMenu();
							MenuItem menuItem = new MenuItem();
							menuItem.Header = string.Format("Lookup {0} in IMDb", text2);
							menuItem.Tag = text2;
							menuItem.Click += ImdbLookup;
							contextMenu.Items.Add(menuItem);
							MenuItem menuItem2 = new MenuItem();
							menuItem2.Header = "Copy crew";
							menuItem2.Click += CopyCrew;
							contextMenu.Items.Add(menuItem2);
							textBlock.ContextMenu = contextMenu;
							if (m_InCreditCount % 2 == 1)
							{
								textBlock.Background = Brushes.MistyRose;
								textBlock2.Background = Brushes.MistyRose;
							}
							else
							{
								textBlock.Background = Brushes.Azure;
								textBlock2.Background = Brushes.Azure;
							}
							grdCrew.Children.Add(textBlock);
							grdCrew.Children.Add(textBlock2);
							Grid.SetRow(textBlock, m_rowNum);
							Grid.SetRow(textBlock2, m_rowNum);
							Grid.SetColumn(textBlock2, 1);
						}
						else
						{
							string value9 = xmlNode.Attributes["Type"].Value;
							string value10 = xmlNode.Attributes["Caption"].Value;
							TextBlock textBlock3 = new TextBlock();
							textBlock3.FontWeight = FontWeights.Bold;
							if (Operators.CompareString(value9, "Group", false) != 0)
							{
								if (Operators.CompareString(value9, "Episode", false) != 0)
								{
									if (Operators.CompareString(value9, "EndDiv", false) != 0)
									{
										throw new Exception("Unexpected divider Type");
									}
									if (m_GroupIndent > 0)
									{
										m_GroupIndent = m_GroupIndent - 3;
									}
									else if (m_EpisodeIndent > 0)
									{
										m_EpisodeIndent = 0;
									}
								}
								else
								{
									textBlock3.Background = new SolidColorBrush((Color?)ColorConverter.ConvertFromString("#AAC0DF") ?? default(Color));
									textBlock3.Text = value10;
									m_EpisodeIndent = 3;
								}
							}
							else
							{
								m_GroupIndent = m_GroupIndent + 3;
								textBlock3.Background = new SolidColorBrush((Color?)ColorConverter.ConvertFromString("#BAD6D5") ?? default(Color));
								textBlock3.Text = Filler(m_EpisodeIndent, m_GroupIndent, 0) + value10;
							}
							if (Operators.CompareString(textBlock3.Text, string.Empty, false) != 0)
							{
								grdCrew.Children.Add(textBlock3);
								Grid.SetRow(textBlock3, m_rowNum);
								Grid.SetColumnSpan(textBlock3, 2);
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception e = ex;
				clsError.ShowError(e);
				ProjectData.ClearProjectError();
			}
		}
		private void CopyCrew(object sender, RoutedEventArgs e)
		{
			try
			{
				string text = m_Doc.SelectSingleNode("DVD/Credits").OuterXml.Replace("š", "s").Replace("Š", "S").Replace("ž", "z")
					.Replace("Ž", "Z");
				string innerXml = m_Doc.SelectSingleNode("DVD/Title").InnerXml;
				Clipboard.SetText("<?xml version=\"1.0\" encoding=\"ISO-8859-1\"?>\r\n<CrewInformation>" + string.Format("<Title>{0}</Title>", innerXml) + text + "</CrewInformation>");
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception e2 = ex;
				clsError.ShowError(e2);
				ProjectData.ClearProjectError();
			}
		}
		private void ImdbLookup(object sender, RoutedEventArgs e)
		{
			try
			{
				MenuItem menuItem = (MenuItem)sender;
				Process.Start(string.Format("https://www.imdb.com/find?s=nm&q={0}&ref_=nv_sr_sm", Uri.EscapeDataString(Convert.ToString(RuntimeHelpers.GetObjectValue(menuItem.Tag)))));
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception e2 = ex;
				clsError.ShowError(e2);
				ProjectData.ClearProjectError();
			}
		}
		private void AddCreditType(string CreditType)
		{
			RowDefinition rowDefinition = new RowDefinition();
			rowDefinition.Height = new GridLength(1.0, GridUnitType.Auto);
			grdCrew.RowDefinitions.Add(rowDefinition);
			string text = new string(' ', m_EpisodeIndent);
			TextBlock textBlock = new TextBlock();
			textBlock.FontWeight = FontWeights.Bold;
			textBlock.Text = text + CreditType;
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
				ProjectData.SetProjectError(ex);
				Exception e = ex;
				clsError.ShowError(e);
				ProjectData.ClearProjectError();
			}
		}
		private int GetCrewCount(System.Xml.XmlNodeList NodeList)
		{
			int num = 0;
			try
			{
				foreach (object obj in NodeList)
				{
					if (Operators.CompareString(((System.Xml.XmlNode)obj).Name, "Credit", false) == 0)
					{
						num = checked(num + 1);
					}
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception e = ex;
				clsError.ShowError(e);
				ProjectData.ClearProjectError();
			}
			return num;
		}
		private int GetDiscreteCount(System.Xml.XmlNodeList Nodelist)
		{
			List<string> list = new List<string>();
			try
			{
				foreach (object obj in Nodelist)
				{
					System.Xml.XmlNode xmlNode = (System.Xml.XmlNode)obj;
					if (Operators.CompareString(xmlNode.Name, "Credit", false) == 0)
					{
						string value = xmlNode.Attributes["FirstName"].Value;
						string value2 = xmlNode.Attributes["MiddleName"].Value;
						string value3 = xmlNode.Attributes["LastName"].Value;
						string text = string.Format("{0} {1} {2}", value, value2, value3).Replace("  ", " ");
						if (!list.Contains(text))
						{
							list.Add(text);
						}
					}
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				Exception e = ex;
				clsError.ShowError(e);
				ProjectData.ClearProjectError();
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
