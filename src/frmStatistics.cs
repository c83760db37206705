/*
 * Shows saved game statistics as a list of panels on one tab, with filter checkboxes on a second
 * tab. The constructor loads the file, sorts it by time, localizes the labels and runs Filter
 * once. Filter rebuilds FilteredStatistics from AllStatistics. The difficulty stage seeds the
 * list, and each later criterion only removes entries. Filter then replaces the list tab's panels.
 * Returning to the list tab reruns Filter, so checkbox changes appear only then.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace PocketSudoku
{
	public class frmStatistics : Form
	{
		private System.ComponentModel.IContainer components;

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}

			base.Dispose(disposing);
		}

		#region Designable Code

		private MainMenu mainMenu1;
		private TabControl tabControl;
		private TabPage tabList;
		private TabPage tabFilters;
		private CheckBox cbNonSquiggly;
		private CheckBox cbSquiggly;
		private CheckBox cbWODiagonals;
		private CheckBox cbWDiagonals;
		private CheckBox cb44;
		private CheckBox cb43;
		private CheckBox cb34;
		private CheckBox cb33;
		private CheckBox cb32;
		private CheckBox cb23;
		private CheckBox cb22;
		private CheckBox cbAutomatic;
		private CheckBox cbSemiAutomatic;
		private CheckBox cbManual;
		private CheckBox cbLevelEX;
		private CheckBox cbLevelVH;
		private CheckBox cbLevelH;
		private CheckBox cbLevelM;
		private CheckBox cbLevelE;
		private CheckBox cbLevelVE;
		private CheckBox cbWOHints;
		private CheckBox cbWHints;
		private CheckBox cbUnknown;

		private void InitializeComponent()
		{
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.tabControl = new System.Windows.Forms.TabControl();
			this.tabList = new System.Windows.Forms.TabPage();
			this.tabFilters = new System.Windows.Forms.TabPage();
			this.cbUnknown = new System.Windows.Forms.CheckBox();
			this.cbWOHints = new System.Windows.Forms.CheckBox();
			this.cbWHints = new System.Windows.Forms.CheckBox();
			this.cbNonSquiggly = new System.Windows.Forms.CheckBox();
			this.cbSquiggly = new System.Windows.Forms.CheckBox();
			this.cbWODiagonals = new System.Windows.Forms.CheckBox();
			this.cbWDiagonals = new System.Windows.Forms.CheckBox();
			this.cb44 = new System.Windows.Forms.CheckBox();
			this.cb43 = new System.Windows.Forms.CheckBox();
			this.cb34 = new System.Windows.Forms.CheckBox();
			this.cb33 = new System.Windows.Forms.CheckBox();
			this.cb32 = new System.Windows.Forms.CheckBox();
			this.cb23 = new System.Windows.Forms.CheckBox();
			this.cb22 = new System.Windows.Forms.CheckBox();
			this.cbAutomatic = new System.Windows.Forms.CheckBox();
			this.cbSemiAutomatic = new System.Windows.Forms.CheckBox();
			this.cbManual = new System.Windows.Forms.CheckBox();
			this.cbLevelEX = new System.Windows.Forms.CheckBox();
			this.cbLevelVH = new System.Windows.Forms.CheckBox();
			this.cbLevelH = new System.Windows.Forms.CheckBox();
			this.cbLevelM = new System.Windows.Forms.CheckBox();
			this.cbLevelE = new System.Windows.Forms.CheckBox();
			this.cbLevelVE = new System.Windows.Forms.CheckBox();
			this.tabControl.SuspendLayout();
			this.tabFilters.SuspendLayout();
			this.SuspendLayout();
			// 
			// tabControl
			// 
			this.tabControl.Controls.Add(this.tabList);
			this.tabControl.Controls.Add(this.tabFilters);
			this.tabControl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabControl.Location = new System.Drawing.Point(0, 0);
			this.tabControl.Name = "tabControl";
			this.tabControl.SelectedIndex = 0;
			this.tabControl.Size = new System.Drawing.Size(240, 268);
			this.tabControl.TabIndex = 0;
			this.tabControl.SelectedIndexChanged += new System.EventHandler(this.tabControl_SelectedIndexChanged);
			// 
			// tabList
			// 
			this.tabList.AutoScroll = true;
			this.tabList.Location = new System.Drawing.Point(0, 0);
			this.tabList.Name = "tabList";
			this.tabList.Size = new System.Drawing.Size(240, 245);
			this.tabList.Text = "List";
			// 
			// tabFilters
			// 
			this.tabFilters.AutoScroll = true;
			this.tabFilters.Controls.Add(this.cbUnknown);
			this.tabFilters.Controls.Add(this.cbWOHints);
			this.tabFilters.Controls.Add(this.cbWHints);
			this.tabFilters.Controls.Add(this.cbNonSquiggly);
			this.tabFilters.Controls.Add(this.cbSquiggly);
			this.tabFilters.Controls.Add(this.cbWODiagonals);
			this.tabFilters.Controls.Add(this.cbWDiagonals);
			this.tabFilters.Controls.Add(this.cb44);
			this.tabFilters.Controls.Add(this.cb43);
			this.tabFilters.Controls.Add(this.cb34);
			this.tabFilters.Controls.Add(this.cb33);
			this.tabFilters.Controls.Add(this.cb32);
			this.tabFilters.Controls.Add(this.cb23);
			this.tabFilters.Controls.Add(this.cb22);
			this.tabFilters.Controls.Add(this.cbAutomatic);
			this.tabFilters.Controls.Add(this.cbSemiAutomatic);
			this.tabFilters.Controls.Add(this.cbManual);
			this.tabFilters.Controls.Add(this.cbLevelEX);
			this.tabFilters.Controls.Add(this.cbLevelVH);
			this.tabFilters.Controls.Add(this.cbLevelH);
			this.tabFilters.Controls.Add(this.cbLevelM);
			this.tabFilters.Controls.Add(this.cbLevelE);
			this.tabFilters.Controls.Add(this.cbLevelVE);
			this.tabFilters.Location = new System.Drawing.Point(0, 0);
			this.tabFilters.Name = "tabFilters";
			this.tabFilters.Size = new System.Drawing.Size(240, 245);
			this.tabFilters.Text = "Filters";
			// 
			// cbUnknown
			// 
			this.cbUnknown.Checked = true;
			this.cbUnknown.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbUnknown.Location = new System.Drawing.Point(11, 109);
			this.cbUnknown.Name = "cbUnknown";
			this.cbUnknown.Size = new System.Drawing.Size(86, 17);
			this.cbUnknown.TabIndex = 42;
			this.cbUnknown.Text = "Unknown";
			// 
			// cbWOHints
			// 
			this.cbWOHints.Checked = true;
			this.cbWOHints.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbWOHints.Location = new System.Drawing.Point(115, 189);
			this.cbWOHints.Name = "cbWOHints";
			this.cbWOHints.Size = new System.Drawing.Size(110, 17);
			this.cbWOHints.TabIndex = 41;
			this.cbWOHints.Text = "Without hints";
			// 
			// cbWHints
			// 
			this.cbWHints.Checked = true;
			this.cbWHints.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbWHints.Location = new System.Drawing.Point(115, 172);
			this.cbWHints.Name = "cbWHints";
			this.cbWHints.Size = new System.Drawing.Size(92, 17);
			this.cbWHints.TabIndex = 40;
			this.cbWHints.Text = "With hints";
			// 
			// cbNonSquiggly
			// 
			this.cbNonSquiggly.Checked = true;
			this.cbNonSquiggly.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbNonSquiggly.Location = new System.Drawing.Point(11, 189);
			this.cbNonSquiggly.Name = "cbNonSquiggly";
			this.cbNonSquiggly.Size = new System.Drawing.Size(109, 17);
			this.cbNonSquiggly.TabIndex = 39;
			this.cbNonSquiggly.Text = "Non-squiggly";
			// 
			// cbSquiggly
			// 
			this.cbSquiggly.Checked = true;
			this.cbSquiggly.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbSquiggly.Location = new System.Drawing.Point(11, 172);
			this.cbSquiggly.Name = "cbSquiggly";
			this.cbSquiggly.Size = new System.Drawing.Size(86, 17);
			this.cbSquiggly.TabIndex = 38;
			this.cbSquiggly.Text = "Squiggly";
			// 
			// cbWODiagonals
			// 
			this.cbWODiagonals.Checked = true;
			this.cbWODiagonals.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbWODiagonals.Location = new System.Drawing.Point(11, 149);
			this.cbWODiagonals.Name = "cbWODiagonals";
			this.cbWODiagonals.Size = new System.Drawing.Size(136, 17);
			this.cbWODiagonals.TabIndex = 37;
			this.cbWODiagonals.Text = "Without diagonals";
			// 
			// cbWDiagonals
			// 
			this.cbWDiagonals.Checked = true;
			this.cbWDiagonals.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbWDiagonals.Location = new System.Drawing.Point(11, 132);
			this.cbWDiagonals.Name = "cbWDiagonals";
			this.cbWDiagonals.Size = new System.Drawing.Size(110, 17);
			this.cbWDiagonals.TabIndex = 36;
			this.cbWDiagonals.Text = "With diagonals";
			// 
			// cb44
			// 
			this.cb44.Checked = true;
			this.cb44.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cb44.Location = new System.Drawing.Point(115, 109);
			this.cb44.Name = "cb44";
			this.cb44.Size = new System.Drawing.Size(53, 17);
			this.cb44.TabIndex = 35;
			this.cb44.Text = "4x4";
			// 
			// cb43
			// 
			this.cb43.Checked = true;
			this.cb43.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cb43.Location = new System.Drawing.Point(115, 92);
			this.cb43.Name = "cb43";
			this.cb43.Size = new System.Drawing.Size(54, 17);
			this.cb43.TabIndex = 34;
			this.cb43.Text = "4x3";
			// 
			// cb34
			// 
			this.cb34.Checked = true;
			this.cb34.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cb34.Location = new System.Drawing.Point(115, 75);
			this.cb34.Name = "cb34";
			this.cb34.Size = new System.Drawing.Size(54, 17);
			this.cb34.TabIndex = 33;
			this.cb34.Text = "3x4";
			// 
			// cb33
			// 
			this.cb33.Checked = true;
			this.cb33.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cb33.Location = new System.Drawing.Point(115, 58);
			this.cb33.Name = "cb33";
			this.cb33.Size = new System.Drawing.Size(50, 17);
			this.cb33.TabIndex = 32;
			this.cb33.Text = "3x3";
			// 
			// cb32
			// 
			this.cb32.Checked = true;
			this.cb32.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cb32.Location = new System.Drawing.Point(115, 41);
			this.cb32.Name = "cb32";
			this.cb32.Size = new System.Drawing.Size(53, 17);
			this.cb32.TabIndex = 31;
			this.cb32.Text = "3x2";
			// 
			// cb23
			// 
			this.cb23.Checked = true;
			this.cb23.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cb23.Location = new System.Drawing.Point(115, 24);
			this.cb23.Name = "cb23";
			this.cb23.Size = new System.Drawing.Size(54, 17);
			this.cb23.TabIndex = 30;
			this.cb23.Text = "2x3";
			// 
			// cb22
			// 
			this.cb22.Checked = true;
			this.cb22.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cb22.Location = new System.Drawing.Point(115, 7);
			this.cb22.Name = "cb22";
			this.cb22.Size = new System.Drawing.Size(50, 17);
			this.cb22.TabIndex = 29;
			this.cb22.Text = "2x2";
			// 
			// cbAutomatic
			// 
			this.cbAutomatic.Checked = true;
			this.cbAutomatic.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbAutomatic.Location = new System.Drawing.Point(11, 246);
			this.cbAutomatic.Name = "cbAutomatic";
			this.cbAutomatic.Size = new System.Drawing.Size(86, 17);
			this.cbAutomatic.TabIndex = 28;
			this.cbAutomatic.Text = "Automatic";
			// 
			// cbSemiAutomatic
			// 
			this.cbSemiAutomatic.Checked = true;
			this.cbSemiAutomatic.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbSemiAutomatic.Location = new System.Drawing.Point(11, 229);
			this.cbSemiAutomatic.Name = "cbSemiAutomatic";
			this.cbSemiAutomatic.Size = new System.Drawing.Size(118, 17);
			this.cbSemiAutomatic.TabIndex = 27;
			this.cbSemiAutomatic.Text = "Semi Automatic";
			// 
			// cbManual
			// 
			this.cbManual.Checked = true;
			this.cbManual.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbManual.Location = new System.Drawing.Point(11, 212);
			this.cbManual.Name = "cbManual";
			this.cbManual.Size = new System.Drawing.Size(73, 17);
			this.cbManual.TabIndex = 26;
			this.cbManual.Text = "Manual";
			// 
			// cbLevelEX
			// 
			this.cbLevelEX.Checked = true;
			this.cbLevelEX.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbLevelEX.Location = new System.Drawing.Point(11, 92);
			this.cbLevelEX.Name = "cbLevelEX";
			this.cbLevelEX.Size = new System.Drawing.Size(69, 17);
			this.cbLevelEX.TabIndex = 25;
			this.cbLevelEX.Text = "Expert";
			// 
			// cbLevelVH
			// 
			this.cbLevelVH.Checked = true;
			this.cbLevelVH.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbLevelVH.Location = new System.Drawing.Point(11, 75);
			this.cbLevelVH.Name = "cbLevelVH";
			this.cbLevelVH.Size = new System.Drawing.Size(84, 17);
			this.cbLevelVH.TabIndex = 24;
			this.cbLevelVH.Text = "Very Hard";
			// 
			// cbLevelH
			// 
			this.cbLevelH.Checked = true;
			this.cbLevelH.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbLevelH.Location = new System.Drawing.Point(11, 58);
			this.cbLevelH.Name = "cbLevelH";
			this.cbLevelH.Size = new System.Drawing.Size(61, 17);
			this.cbLevelH.TabIndex = 23;
			this.cbLevelH.Text = "Hard";
			// 
			// cbLevelM
			// 
			this.cbLevelM.Checked = true;
			this.cbLevelM.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbLevelM.Location = new System.Drawing.Point(11, 41);
			this.cbLevelM.Name = "cbLevelM";
			this.cbLevelM.Size = new System.Drawing.Size(73, 17);
			this.cbLevelM.TabIndex = 22;
			this.cbLevelM.Text = "Medium";
			// 
			// cbLevelE
			// 
			this.cbLevelE.Checked = true;
			this.cbLevelE.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbLevelE.Location = new System.Drawing.Point(11, 24);
			this.cbLevelE.Name = "cbLevelE";
			this.cbLevelE.Size = new System.Drawing.Size(59, 17);
			this.cbLevelE.TabIndex = 21;
			this.cbLevelE.Text = "Easy";
			// 
			// cbLevelVE
			// 
			this.cbLevelVE.Checked = true;
			this.cbLevelVE.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbLevelVE.Location = new System.Drawing.Point(11, 7);
			this.cbLevelVE.Name = "cbLevelVE";
			this.cbLevelVE.Size = new System.Drawing.Size(86, 17);
			this.cbLevelVE.TabIndex = 20;
			this.cbLevelVE.Text = "Very Easy";
			// 
			// frmStatistics
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size(240, 268);
			this.Controls.Add(this.tabControl);
			this.Menu = this.mainMenu1;
			this.Name = "frmStatistics";
			this.Text = "Statistics";
			this.tabControl.ResumeLayout(false);
			this.tabFilters.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		#endregion

		#region Properties

		/// <summary>
		/// AllStatistics keeps the loaded, time-sorted entries unchanged. FilteredStatistics is
		/// replaced on every Filter call.
		/// </summary>
		private StatisticsList	AllStatistics;
		private StatisticsList	FilteredStatistics;
		
		private XmlFile			Language;

		#endregion

		#region Event Handlers

		/// <summary>
		/// Sorting happens before the first Filter, so the filtered list keeps time order. The
		/// stages add entries in source order and only remove afterwards. All boxes start checked,
		/// so the first pass drops only entries whose values match no box.
		/// </summary>
		public frmStatistics(string StatisticsFile, XmlFile language)
		{
			InitializeComponent();
			
			AllStatistics = new StatisticsList();
			AllStatistics.LoadFromFile(StatisticsFile);
			AllStatistics.SortByTime();
			Language = language;

			#region Assign Strings

			this.Text = language["StatisticsTitle"];

			cbLevelVE.Text = language["VeryEasy"];
			cbLevelE.Text = language["Easy"];
			cbLevelM.Text = language["Medium"];
			cbLevelH.Text = language["Hard"];
			cbLevelVH.Text = language["VeryHard"];
			cbLevelEX.Text = language["Expert"];
			cbUnknown.Text = language["Unknown"];

			cbManual.Text = language["Manual"];
			cbSemiAutomatic.Text = language["SemiAutomatic"];
			cbAutomatic.Text = language["Automatic"];

			cbWDiagonals.Text = language["StatisticsWithDiagonals"];
			cbWODiagonals.Text = language["StatisticsWithoutDiagonals"];

			cbSquiggly.Text = language["StatisticsWithSquiggly"];
			cbNonSquiggly.Text = language["StatisticsWithoutSquiggly"];

			cbWHints.Text = language["StatisticsWithHints"];
			cbWOHints.Text = language["StatisticsWithoutHints"];


			tabList.Text = language["StatisticsList"];
			tabFilters.Text = language["StatisticsFilter"];

			#endregion

			Filter();
		}

		public void Filter()
		{
			FilteredStatistics = new StatisticsList();

			#region Difficulty

			// This is the only stage that adds entries. If no difficulty box is checked the list
			// stays empty, and every later stage has nothing to do.
			List<Difficulty> FilterDifficulty = new List<Difficulty>();

			if (cbLevelVE.Checked)
				FilterDifficulty.Add(Difficulty.VeryEasy);
			if (cbLevelE.Checked)
				FilterDifficulty.Add(Difficulty.Easy);
			if (cbLevelM.Checked)
				FilterDifficulty.Add(Difficulty.Medium);
			if (cbLevelH.Checked)
				FilterDifficulty.Add(Difficulty.Hard);
			if (cbLevelVH.Checked)
				FilterDifficulty.Add(Difficulty.VeryHard);
			if (cbLevelEX.Checked)
				FilterDifficulty.Add(Difficulty.Expert);
			if (cbUnknown.Checked)
				FilterDifficulty.Add(Difficulty.Unknown);

			foreach (Statistics stats in AllStatistics.Statistics)
			{
				if (FilterDifficulty.Contains(stats.Difficulty))
					FilteredStatistics.Statistics.Add(stats);
			}

			#endregion

			#region Pencil Mark Mode

			List<PencilMarkMode> FilterPencilMarkMode = new List<PencilMarkMode>();

			if (cbManual.Checked)
				FilterPencilMarkMode.Add(PencilMarkMode.Manual);
			if (cbSemiAutomatic.Checked)
				FilterPencilMarkMode.Add(PencilMarkMode.SemiAutomatic);
			if (cbAutomatic.Checked)
				FilterPencilMarkMode.Add(PencilMarkMode.Automatic);

			// The index advances only when an entry is kept, because RemoveAt shifts the next
			// entry into slot i. With [A, B] and A removed, B moves to 0 and is checked next.
			for (int i = 0 ; i < FilteredStatistics.Statistics.Count ; )
			{
				if (!FilterPencilMarkMode.Contains(FilteredStatistics.Statistics[i].PencilMarkMode))
					FilteredStatistics.Statistics.RemoveAt(i);
				else
					i++;
			}

			#endregion

			#region Sector Dimensions

			// List.Contains compares through Equals, so a match against these freshly created
			// instances depends on how SectorDimensions compares.
			List<SectorDimensions> FilterSectorDimensions = new List<SectorDimensions>();

			if (cb22.Checked)
				FilterSectorDimensions.Add(new SectorDimensions(2, 2));
			if (cb23.Checked)
				FilterSectorDimensions.Add(new SectorDimensions(2, 3));
			if (cb32.Checked)
				FilterSectorDimensions.Add(new SectorDimensions(3, 2));
			if (cb33.Checked)
				FilterSectorDimensions.Add(new SectorDimensions(3, 3));
			if (cb34.Checked)
				FilterSectorDimensions.Add(new SectorDimensions(3, 4));
			if (cb43.Checked)
				FilterSectorDimensions.Add(new SectorDimensions(4, 3));
			if (cb44.Checked)
				FilterSectorDimensions.Add(new SectorDimensions(4, 4));

			for (int i = 0 ; i < FilteredStatistics.Statistics.Count ; )
			{
				if (!FilterSectorDimensions.Contains(FilteredStatistics.Statistics[i].SectorDimensions))
					FilteredStatistics.Statistics.RemoveAt(i);
				else
					i++;
			}

			#endregion

			#region Diagonals

			// With both boxes checked every entry passes. With neither checked, every entry is
			// removed.
			List<bool> FilterDiagonals = new List<bool>();

			if (cbWDiagonals.Checked)
				FilterDiagonals.Add(true);
			if (cbWODiagonals.Checked)
				FilterDiagonals.Add(false);

			for (int i = 0 ; i < FilteredStatistics.Statistics.Count ; )
			{
				if (!FilterDiagonals.Contains(FilteredStatistics.Statistics[i].Diagonals))
					FilteredStatistics.Statistics.RemoveAt(i);
				else
					i++;
			}

			#endregion

			#region Squiggly

			List<bool> FilterSquiggly = new List<bool>();

			if (cbSquiggly.Checked)
				FilterSquiggly.Add(true);
			if (cbNonSquiggly.Checked)
				FilterSquiggly.Add(false);

			for (int i = 0 ; i < FilteredStatistics.Statistics.Count ; )
			{
				if (!FilterSquiggly.Contains(FilteredStatistics.Statistics[i].Squiggly))
					FilteredStatistics.Statistics.RemoveAt(i);
				else
					i++;
			}

			#endregion

			#region Hints

			List<bool> FilterHints = new List<bool>();

			if (cbWHints.Checked)
				FilterHints.Add(true);
			if (cbWOHints.Checked)
				FilterHints.Add(false);

			for (int i = 0 ; i < FilteredStatistics.Statistics.Count ; )
			{
				if (!FilterHints.Contains(FilteredStatistics.Statistics[i].UsedHints))
					FilteredStatistics.Statistics.RemoveAt(i);
				else
					i++;
			}

			#endregion

			#region List

			// Panels are disposed from last to first, so removals do not shift those still to be
			// visited. Clear then empties whatever is left, since Clear itself does not dispose.
			for (int i = tabList.Controls.Count - 1; i >= 0; i--)
				tabList.Controls[i].Dispose();
			tabList.Controls.Clear();

			// nTop adds up panel heights so the panels stack without gaps. Two panels of height 50
			// land at 0 and 50.
			int nTop = 0;

			foreach (Statistics stats in FilteredStatistics.Statistics)
			{
				StatisticsPanel panel = new StatisticsPanel(Language);
				panel.Location = new Point(0, nTop);

				panel.SetName(				stats.Name);
				panel.SetTime(				stats.Time);
				panel.SetDifficulty(		EnumUtils.ToString(stats.Difficulty, Language));
				panel.SetPencilmarks(		EnumUtils.ToString(stats.PencilMarkMode, Language));
				panel.SetSize(				stats.SectorDimensions.ToString());
				panel.SetDiagonals(			stats.Diagonals);
				panel.SetSquiggly(			stats.Squiggly);
				panel.SetHints(				stats.UsedHints);
				panel.SetDate(				stats.dateTime);

				tabList.Controls.Add(panel);

				nTop += panel.Height;
			}

			#endregion
		}

		#endregion

		/// <summary>
		/// Index 0 is the list tab. Filtering on arrival there applies any checkbox edits made on
		/// the filters tab.
		/// </summary>
		private void tabControl_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (tabControl.SelectedIndex == 0)
				Filter();
		}
	}
}
