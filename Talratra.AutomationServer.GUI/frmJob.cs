/*
 * Edits one job in a dialog with three parts: the job type, chosen from a drop-down of offered
 * definitions; one option row per property of that type; and schedule settings kept in an embedded
 * scheduler control. Init must run before LoadData or Save, because it stores the definition list,
 * builds the type row and preselects the first type. LoadData selects the job's type, rebuilds the
 * option rows and fills them. Save writes the type, the option values and the schedule back into
 * the same job object. The type drop-down, LoadData and Save all share the current-definition
 * field, and each change to it rebuilds the option rows.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Talratra.AutomationServer.Core.Data;
using Talratra.AutomationServer.Interfaces;

namespace Talratra.AutomationServer.GUI
{
	public class frmJob : Form
	{
		/// <summary>
		/// Set only by Init; LoadData and InitCommonGrid dereference it, so calling them before
		/// Init throws.
		/// </summary>
		private List<IJobDefinition> _jobDefinitionList;
		/// <summary>
		/// Null after LoadData when the job's type is not among the offered ones; UpdateOptionsGrid
		/// then leaves the options grid empty.
		/// </summary>
		private IJobDefinition _currentJobDefinition;
		private uctJobScheduler _schedulerControl;
		private DevExpress.XtraVerticalGrid.Rows.EditorRow _rowDefinition;

		private System.ComponentModel.IContainer components = null;
		private DevExpress.XtraBars.Navigation.AccordionControl mainAccordion;
		private DevExpress.XtraBars.Navigation.AccordionControlElement elementOptions;
		private DevExpress.XtraBars.Navigation.AccordionControlElement elementScheduler;
		private DevExpress.XtraBars.Navigation.AccordionContentContainer containerScheduler;
		private DevExpress.XtraBars.Navigation.AccordionContentContainer containerOptions;
		private DevExpress.XtraBars.Navigation.AccordionControlElement elementCommon;
		private DevExpress.XtraBars.Navigation.AccordionContentContainer containerCommon;
		private DevExpress.XtraVerticalGrid.VGridControl gridCommon;
		private DevExpress.XtraVerticalGrid.VGridControl gridOptions;
		private TableLayoutPanel tableLayoutPanel1;
		private Button btnCancel;
		private Button btnOK;

		public frmJob()
		{
			InitializeComponent();

			// Created in code and placed in the Scheduler accordion section; LoadData and Save
			// pass the job to it after the type and options are handled.
			_schedulerControl = new uctJobScheduler();
			containerScheduler.Controls.Add(_schedulerControl);

			Icon = Properties.Resources.logo;
		}


		/// <summary>
		/// init job types for current job server
		/// </summary>
		/// <param name="jobDefinitionList"></param>
		public void Init(List<IJobDefinition> jobDefinitionList)
		{
			_jobDefinitionList = jobDefinitionList;
			InitCommonGrid();
		}


		public void LoadData(IJob job)
		{
			// If no offered type has the job's definition id, this is null, the options grid stays
			// empty and none of the stored values are shown.
			_currentJobDefinition = _jobDefinitionList.Where(d => d.JobDefinitionId == job.JobDefinitionId).FirstOrDefault();
			_rowDefinition.Properties.Value = _currentJobDefinition;

			// The option rows are rebuilt from the definition's properties, so this must run
			// before the values are assigned below or they would be cleared.
			UpdateOptionsGrid();

			// options
			var propertyRows = new List<PropertyEditorRow>();
			// Rows are added to gridOptions only by UpdateOptionsGrid, and always as
			// PropertyEditorRow, so this cast matches each row.
			propertyRows.AddRange(gridOptions.Rows.Cast<PropertyEditorRow>());

			foreach(var propValue in job.PropertyValues)
			{
				// Stored values whose name matches no property of the chosen type are dropped.
				var row = propertyRows.Where(r => r.Property.InternalName == propValue.PropertyName).FirstOrDefault();
				if(row != null)
				{
					// Both branches assign the stored value as it is, so every property type is
					// handled the same way.
					switch (row.Property.PropertyType)
					{
						case EnumPropertyType.Text:
							row.Properties.Value = propValue.Value;
							break;

						default:
							row.Properties.Value = propValue.Value;
							break;
					}
				}
			}


			_schedulerControl.LoadData(job);
		}


		public void Save(IJob job)
		{
			// A job whose type is not offered keeps its type until another one is chosen.
			job.JobDefinitionId = _currentJobDefinition?.JobDefinitionId ?? job.JobDefinitionId;

			// Values are rebuilt from the current rows, so values for properties the chosen type
			// lacks are not kept.
			job.PropertyValues.Clear();

			PropertyValue pv;

			// options
			foreach(PropertyEditorRow row in gridOptions.Rows)
			{
				// Values are keyed by the property's internal name, the same key LoadData matches
				// stored values on, so a save followed by a load restores each row.
				pv = new PropertyValue(row.Property.InternalName, row.Properties.Value);
				job.PropertyValues.Add(pv);
			}

			// Schedule settings are written after the type and option values.
			_schedulerControl.Save(job);
		}


		/// <summary>
		/// initialize common grid
		/// </summary>
		private void InitCommonGrid()
		{
			// row definition
			_rowDefinition = new DevExpress.XtraVerticalGrid.Rows.EditorRow();
			_rowDefinition.Properties.Caption = "Type";

			// Items are IJobDefinition objects, so the display handlers show DisplayName both in
			// the edit box and in the drop-down list.
			var jobTypeEditor = gridCommon.RepositoryItems.Add("ComboBoxEdit") as DevExpress.XtraEditors.Repository.RepositoryItemComboBox;
			// Text entry is blocked, so only an offered type can be picked.
			jobTypeEditor.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
			jobTypeEditor.Items.AddRange(_jobDefinitionList.ToArray());
			jobTypeEditor.CustomDisplayText += JobTypeEditor_CustomDisplayText;
			jobTypeEditor.CustomItemDisplayText += JobTypeEditor_CustomItemDisplayText;
			jobTypeEditor.SelectedIndexChanged += JobTypeEditor_SelectedIndexChanged;
			_rowDefinition.Properties.RowEdit = jobTypeEditor;

			// The list must hold at least one type, and the first one is the default for a new
			// job.
			_currentJobDefinition = _jobDefinitionList[0];
			_rowDefinition.Properties.Value = _currentJobDefinition;

			gridCommon.Rows.Add(_rowDefinition);
			
			UpdateOptionsGrid();
		}


		/// <summary>
		/// Update (recreate) options grid dependend on current definition
		/// </summary>
		private void UpdateOptionsGrid()
		{
			// Rows are replaced rather than updated: switching from a type with three properties
			// to one with two leaves exactly two rows.
			gridOptions.Rows.Clear();

			if (_currentJobDefinition != null)
			{
				foreach (var property in _currentJobDefinition.Properties)
				{
					gridOptions.Rows.Add(new PropertyEditorRow(property, gridOptions));
				}
			}
		}

		private void JobTypeEditor_SelectedIndexChanged(object sender, EventArgs e)
		{
			// The sender is the combo box editor that the grid creates from the repository item,
			// so SelectedItem is one of the IJobDefinition objects added in InitCommonGrid.
			var jobType = sender as DevExpress.XtraEditors.ComboBoxEdit;
			// Changing the type rebuilds the option rows, so any values entered for the previous
			// type are lost.
			_currentJobDefinition = jobType.SelectedItem as IJobDefinition;

			UpdateOptionsGrid();
		}

		private void JobTypeEditor_CustomItemDisplayText(object sender, DevExpress.XtraEditors.CustomItemDisplayTextEventArgs e)
		{
			if (e.Value != null)
			{
				// Every item in the list is an IJobDefinition, so this cast succeeds for any
				// non-null value.
				e.DisplayText = (e.Value as IJobDefinition).DisplayName;
			}
			else
			{
				// A null value, such as the one LoadData sets when no type matches, shows an empty
				// box.
				e.DisplayText = "";
			}
		}

		private void JobTypeEditor_CustomDisplayText(object sender, DevExpress.XtraEditors.Controls.CustomDisplayTextEventArgs e)
		{
			if (e.Value != null)
			{
				e.DisplayText = (e.Value as IJobDefinition).DisplayName;
			}
			else
			{
				e.DisplayText = "";
			}
		}

		private void accordionControlElement1_Click(object sender, EventArgs e)
		{

		}

		private void elementOptions_Click(object sender, EventArgs e)
		{

		}

		private void mainAccordion_Click(object sender, EventArgs e)
		{

		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			// Only btnCancel has its DialogResult set in the designer, so OK sets it here.
			DialogResult = DialogResult.OK;
			Close();
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			// btnCancel also has DialogResult.Cancel set in the designer, so this handler and the
			// designer setting give the same result.
			DialogResult = DialogResult.Cancel;
			Close();
		}


		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// The accordion fills the top row of the table and spans both columns. OK and Cancel sit
		/// in the third row, with 5-pixel spacer rows above and below it. Cancel sits in the fixed
		/// 99-pixel right column, and OK is anchored right in the left column, so it sits next to
		/// Cancel.
		/// </summary>
		private void InitializeComponent()
		{
			this.mainAccordion = new DevExpress.XtraBars.Navigation.AccordionControl();
			this.elementCommon = new DevExpress.XtraBars.Navigation.AccordionControlElement();
			this.containerCommon = new DevExpress.XtraBars.Navigation.AccordionContentContainer();
			this.gridCommon = new DevExpress.XtraVerticalGrid.VGridControl();
			this.elementOptions = new DevExpress.XtraBars.Navigation.AccordionControlElement();
			this.containerOptions = new DevExpress.XtraBars.Navigation.AccordionContentContainer();
			this.gridOptions = new DevExpress.XtraVerticalGrid.VGridControl();
			this.elementScheduler = new DevExpress.XtraBars.Navigation.AccordionControlElement();
			this.containerScheduler = new DevExpress.XtraBars.Navigation.AccordionContentContainer();
			this.tableLayoutPanel1 = new TableLayoutPanel();
			this.btnCancel = new Button();
			this.btnOK = new Button();
			((System.ComponentModel.ISupportInitialize)(this.mainAccordion)).BeginInit();
			this.containerCommon.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.gridCommon)).BeginInit();
			this.containerOptions.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.gridOptions)).BeginInit();
			this.tableLayoutPanel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// mainAccordion
			// 
			this.tableLayoutPanel1.SetColumnSpan(this.mainAccordion, 2);
			this.mainAccordion.Dock = DockStyle.Fill;
			this.mainAccordion.Elements.AddRange(new DevExpress.XtraBars.Navigation.AccordionControlElement[] {
				this.elementCommon,
				this.elementOptions,
				this.elementScheduler});
			this.mainAccordion.Location = new System.Drawing.Point(3, 3);
			this.mainAccordion.LookAndFeel.SkinName = "Office 2016 Colorful";
			this.mainAccordion.LookAndFeel.UseDefaultLookAndFeel = false;
			this.mainAccordion.Name = "mainAccordion";
			this.mainAccordion.Size = new System.Drawing.Size(451, 444);
			this.mainAccordion.TabIndex = 0;
			this.mainAccordion.Click += new EventHandler(this.mainAccordion_Click);
			// 
			// elementCommon
			// 
			this.elementCommon.ContentContainer = this.containerCommon;
			this.elementCommon.Expanded = true;
			this.elementCommon.Name = "elementCommon";
			this.elementCommon.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
			this.elementCommon.Text = "Common";
			// 
			// containerCommon
			// 
			this.containerCommon.Appearance.BackColor = System.Drawing.SystemColors.Control;
			this.containerCommon.Appearance.Options.UseBackColor = true;
			this.containerCommon.Controls.Add(this.gridCommon);
			this.containerCommon.Name = "containerCommon";
			this.containerCommon.Size = new System.Drawing.Size(434, 300);
			this.containerCommon.TabIndex = 3;
			// 
			// gridCommon
			// 
			this.gridCommon.Dock = DockStyle.Fill;
			this.gridCommon.LayoutStyle = DevExpress.XtraVerticalGrid.LayoutViewStyle.SingleRecordView;
			this.gridCommon.Location = new System.Drawing.Point(0, 0);
			this.gridCommon.Name = "gridCommon";
			this.gridCommon.OptionsView.MinRowAutoHeight = 15;
			this.gridCommon.RecordWidth = 150;
			this.gridCommon.RowHeaderWidth = 50;
			this.gridCommon.Size = new System.Drawing.Size(434, 300);
			this.gridCommon.TabIndex = 1;
			// 
			// elementOptions
			// 
			this.elementOptions.ContentContainer = this.containerOptions;
			this.elementOptions.Expanded = true;
			this.elementOptions.Name = "elementOptions";
			this.elementOptions.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
			this.elementOptions.Text = "Options";
			this.elementOptions.Click += new EventHandler(this.elementOptions_Click);
			// 
			// containerOptions
			// 
			this.containerOptions.Appearance.BackColor = System.Drawing.SystemColors.Control;
			this.containerOptions.Appearance.Options.UseBackColor = true;
			this.containerOptions.Controls.Add(this.gridOptions);
			this.containerOptions.Name = "containerOptions";
			this.containerOptions.Size = new System.Drawing.Size(434, 300);
			this.containerOptions.TabIndex = 1;
			// 
			// gridOptions
			// 
			this.gridOptions.Dock = DockStyle.Fill;
			this.gridOptions.LayoutStyle = DevExpress.XtraVerticalGrid.LayoutViewStyle.SingleRecordView;
			this.gridOptions.Location = new System.Drawing.Point(0, 0);
			this.gridOptions.Name = "gridOptions";
			this.gridOptions.OptionsView.MinRowAutoHeight = 15;
			this.gridOptions.RecordWidth = 150;
			this.gridOptions.RowHeaderWidth = 50;
			this.gridOptions.Size = new System.Drawing.Size(434, 300);
			this.gridOptions.TabIndex = 1;
			// 
			// elementScheduler
			// 
			this.elementScheduler.ContentContainer = this.containerScheduler;
			this.elementScheduler.Name = "elementScheduler";
			this.elementScheduler.Style = DevExpress.XtraBars.Navigation.ElementStyle.Item;
			this.elementScheduler.Text = "Scheduler";
			// 
			// containerScheduler
			// 
			this.containerScheduler.Appearance.BackColor = System.Drawing.SystemColors.Control;
			this.containerScheduler.Appearance.Options.UseBackColor = true;
			this.containerScheduler.Name = "containerScheduler";
			this.containerScheduler.Size = new System.Drawing.Size(434, 300);
			this.containerScheduler.TabIndex = 2;
			// 
			// tableLayoutPanel1
			// 
			this.tableLayoutPanel1.ColumnCount = 2;
			this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
			this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 99F));
			this.tableLayoutPanel1.Controls.Add(this.mainAccordion, 0, 0);
			this.tableLayoutPanel1.Controls.Add(this.btnCancel, 1, 2);
			this.tableLayoutPanel1.Controls.Add(this.btnOK, 0, 2);
			this.tableLayoutPanel1.Dock = DockStyle.Fill;
			this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
			this.tableLayoutPanel1.Name = "tableLayoutPanel1";
			this.tableLayoutPanel1.RowCount = 4;
			this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
			this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 5F));
			this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 29F));
			this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 5F));
			this.tableLayoutPanel1.Size = new System.Drawing.Size(457, 489);
			this.tableLayoutPanel1.TabIndex = 1;
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Right));
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(362, 458);
			this.btnCancel.Margin = new Padding(3, 3, 20, 3);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 1;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.UseVisualStyleBackColor = true;
			this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
			// 
			// btnOK
			// 
			this.btnOK.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Right));
			this.btnOK.Location = new System.Drawing.Point(280, 458);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(75, 23);
			this.btnOK.TabIndex = 2;
			this.btnOK.Text = "OK";
			this.btnOK.UseVisualStyleBackColor = true;
			this.btnOK.Click += new EventHandler(this.btnOK_Click);
			// 
			// frmJob
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(457, 489);
			this.Controls.Add(this.tableLayoutPanel1);
			this.Name = "frmJob";
			this.Text = "Talratra.AutomationServer - Job";
			((System.ComponentModel.ISupportInitialize)(this.mainAccordion)).EndInit();
			this.containerCommon.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.gridCommon)).EndInit();
			this.containerOptions.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.gridOptions)).EndInit();
			this.tableLayoutPanel1.ResumeLayout(false);
			this.ResumeLayout(false);
		}

	}

}
