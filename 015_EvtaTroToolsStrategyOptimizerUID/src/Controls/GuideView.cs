/*
 * Displays a strategy guide as a fixed tool window: a picture on top, then a table of
 * GuideTextItem controls, one per guide block, and a right-aligned footer text. The constructor
 * builds a GuideViewModel from the parent view model, strategy and language service, and listens
 * to its PropertyChanged. The guide is built on Load and rebuilt whenever the model reports a
 * Strategy change. Closing the form calls the model's OnClosed.
 */
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.StrategyOptimizer.View.Data;
using EvtaTro.Tools.StrategyOptimizer.View.Data.Guide;
using EvtaTro.Tools.StrategyOptimizer.View.ViewModel;

namespace EvtaTro.Tools.StrategyOptimizer.UI.DevEx.Controls
{
    using System;
    using System.Drawing;

    using DevExpress.Utils;
    using DevExpress.XtraEditors;
    using DevExpress.XtraEditors.Controls;

    using EvtaTro.Tools.StrategyOptimizer.View.ViewModel;

    public class GuideView : XtraForm
    {
        readonly Font SiteTextFont = new Font("Tahoma", 8.25F, FontStyle.Italic);
        /// <summary>
        /// Footer box size: 254 pixels wide, the same as the picture, and 40 high, two rows of 20.
        /// </summary>
        readonly Size SiteTextSize = new Size(254, 20 * 2);

        private GuideViewModel m_GuideViewModel;
        readonly ILanguageService m_LanguageServise;

        private System.ComponentModel.IContainer components;
        private PictureEdit picture;
        private System.Windows.Forms.TableLayoutPanel tableLayout;
        
        public GuideView(StrategyOptimizerViewModel parentViewModel, StrategyData strategy, ILanguageService languageService)
        {
            this.InitializeComponent();

            this.m_LanguageServise = languageService;
            this.m_GuideViewModel = new GuideViewModel()
                                     {
                                         LanguageService = languageService,
                                         Strategy = strategy,
                                         ParentViewModel = parentViewModel,
                                     };

            this.m_GuideViewModel.PropertyChanged += m_GuideViewModel_PropertyChanged;
        }

        /// <summary>
        /// Only a change to Strategy rebuilds the guide; other property names are ignored.
        /// </summary>
        private void m_GuideViewModel_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "Strategy")
            {
                this.LoadGuide();
            }
        }

        public GuideViewModel GuideViewModel
        {
            get { return this.m_GuideViewModel; }
            set { this.m_GuideViewModel = value; }
        }
        
        private void GuidView_Load(object sender, EventArgs e)
        {
            this.LoadGuide();
        }

        /// <summary>
        /// Rebuilds the text blocks, picture and caption from the model's current Blocks, Data and
        /// Strategy.
        /// </summary>
        private void LoadGuide()
        {
            this.AddGuideTextItems();
            this.AddPicture();
            this.SetGuideCaption();
        }
        
        private void SetGuideCaption()
        {
            // The caption is the localized title prefix followed by the strategy's value.
            this.Text = m_LanguageServise.GetString("label.option.strategy.guide.dash.dash.titlecase") + 
                this.m_GuideViewModel.Strategy.GetValue();
        }

        private void AddPicture()
        {
            this.picture.EditValue = this.m_GuideViewModel.Data.Picture;
        }

        private void AddGuideTextItems()
        {
            // Layout is suspended while controls are swapped, so the auto-sizing form recomputes
            // once at PerformLayout.
            this.SuspendLayout();

            // Clearing first keeps a rebuild from stacking new items under the old ones. Blocks
            // whose Text equals String.Empty are left out, and the footer is added last so it sits
            // below them.
            this.tableLayout.Controls.Clear();
            foreach (GuideBlock guideBlock in m_GuideViewModel.Blocks)
            {
                if (guideBlock.Text != String.Empty)
                {
                    this.tableLayout.Controls.Add(new GuideTextItem(guideBlock.Caption, guideBlock.Text));
                }
            }
            this.AddFooterSiteTextBox();

            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private void AddFooterSiteTextBox()
        {
            var siteTextBox = new TextEdit()
            {
                EditValue = m_LanguageServise.GetString("help.strategy.guide.site"),
                BorderStyle = BorderStyles.NoBorder,
                Size = SiteTextSize,
                BackColor = Color.White
            };
            siteTextBox.Properties.ReadOnly = true;
            siteTextBox.Properties.Appearance.Font = SiteTextFont;
            siteTextBox.Properties.Appearance.Options.UseFont = true;
            siteTextBox.Properties.Appearance.Options.UseTextOptions = true;
            // Far alignment pushes the footer text to the right edge of its box.
            siteTextBox.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Far;

            this.tableLayout.Controls.Add(siteTextBox);
        }

        public void GuideView_Closed(object sender, EventArgs e)
        {
            m_GuideViewModel.OnClosed();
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
        /// Designer layout: the picture sits at the top left and the table below it at y 212, with
        /// the table and the form both set to grow and shrink with their content.
        /// </summary>
        private void InitializeComponent()
        {
            this.picture = new PictureEdit();
            this.tableLayout = new System.Windows.Forms.TableLayoutPanel();
            ((System.ComponentModel.ISupportInitialize)(this.picture.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // picture
            // 
            this.picture.Location = new System.Drawing.Point(12, 12);
            this.picture.Name = "picture";
            this.picture.Properties.PictureStoreMode = PictureStoreMode.Image;
            this.picture.Properties.ReadOnly = true;
            this.picture.Properties.ShowMenu = false;
            this.picture.Properties.SizeMode = PictureSizeMode.Squeeze;
            this.picture.Size = new System.Drawing.Size(254, 194);
            this.picture.TabIndex = 0;
            // 
            // tableLayout
            // 
            this.tableLayout.AutoSize = true;
            this.tableLayout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayout.ColumnCount = 1;
            this.tableLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayout.Location = new System.Drawing.Point(12, 212);
            this.tableLayout.Name = "tableLayout";
            this.tableLayout.RowCount = 1;
            this.tableLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayout.Size = new System.Drawing.Size(0, 0);
            this.tableLayout.TabIndex = 1;
            // 
            // GuideView
            // 
            this.Appearance.BackColor = System.Drawing.Color.White;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(277, 220);
            this.Controls.Add(this.tableLayout);
            this.Controls.Add(this.picture);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "GuideView";
            this.Text = "Option Strategy Guid";
            this.Load += new System.EventHandler(this.GuidView_Load);
            this.Closed += new System.EventHandler(this.GuideView_Closed);
            ((System.ComponentModel.ISupportInitialize)(this.picture.Properties)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
