namespace TELDEDOR.HostTools.ConfigApp
{
    using System;
    using System.ComponentModel;
    using System.Linq;
    using System.Threading;
    using System.Windows.Forms;

    public class Log4NetSimpleViewer : System.Windows.Forms.Form
    {
        bool mWatchingLog = true;
        private readonly System.Threading.Thread logWatcher;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Button buttonClearLog;
        private System.Windows.Forms.TextBox textBox1;
        private System.Windows.Forms.StatusStrip statusStrip1;

        public Log4NetSimpleViewer()
        {
            //
            // Required for Windows Form Designer support
            //
            this.InitializeComponent();
            // A new Thread is a foreground thread by default, so this loop keeps the process alive
            // until mWatchingLog is cleared, on closing or at Dispose.
            this.logWatcher = new System.Threading.Thread(LogWatcher);
            this.logWatcher.Start();
        }

        /// <summary>
        /// Polls mWatchingLog every 500 ms, so it can take up to 500 ms to end after the flag is
        /// cleared. Each time, once the window is made, it appends to the text box what was
        /// logged to log4net's memory appenders since, in their layout.
        /// </summary>
        private void LogWatcher()
        {
            while (this.mWatchingLog)
            {
                System.Threading.Thread.Sleep(500);
                if (this.IsHandleCreated)
                {
                    var text = new System.IO.StringWriter();
                    foreach (var appender in log4net.LogManager.GetRepository(typeof(Log4NetSimpleViewer).Assembly).GetAppenders().OfType<log4net.Appender.MemoryAppender>())
                    {
                        foreach (var loggingEvent in appender.PopAllEvents())
                        {
                            appender.Layout.Format(text, loggingEvent);
                        }
                    }
                    if (text.GetStringBuilder().Length > 0)
                    {
                        this.BeginInvoke((Action)(() => this.textBox1.AppendText(text.ToString())));
                    }
                }
            }
        }

        protected override void OnClosing(CancelEventArgs e)
        {
            base.OnClosing(e);
            // The flag must be cleared before Join, or Join would wait forever on the loop.
            this.mWatchingLog = false;
            // Blocks the UI thread until the watcher wakes and sees the flag, which takes up to
            // 500 ms.
            this.logWatcher.Join();
        }

        /// <summary>
        /// Canceling keeps the form and its text box alive, so showing the form again brings back
        /// the same log text.
        /// </summary>
        protected override void OnFormClosing(System.Windows.Forms.FormClosingEventArgs e)
        {
            // Do not close, instead hide
            e.Cancel = true;
            this.Visible = false;
            base.OnFormClosing(e);
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
        }    
      
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                // A viewer that was never closed still has its watcher running.
                this.mWatchingLog = false;
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }
        
        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.buttonClearLog = new System.Windows.Forms.Button();
            this.textBox1 = new System.Windows.Forms.TextBox();
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.SuspendLayout();
            // 
            // buttonClearLog
            // 
            this.buttonClearLog.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonClearLog.Location = new System.Drawing.Point(419, 12);
            this.buttonClearLog.Name = "buttonClearLog";
            this.buttonClearLog.Size = new System.Drawing.Size(75, 23);
            this.buttonClearLog.TabIndex = 0;
            this.buttonClearLog.Text = "Clear Log";
            this.buttonClearLog.UseVisualStyleBackColor = true;
            this.buttonClearLog.Click += new System.EventHandler(this.buttonClearLog_Click);
            // 
            // textBox1
            // 
            this.textBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.textBox1.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.textBox1.Location = new System.Drawing.Point(12, 41);
            this.textBox1.Multiline = true;
            this.textBox1.Name = "textBox1";
            this.textBox1.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.textBox1.Size = new System.Drawing.Size(482, 200);
            this.textBox1.TabIndex = 1;
            // 
            // statusStrip1
            // 
            this.statusStrip1.Location = new System.Drawing.Point(0, 244);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Size = new System.Drawing.Size(506, 22);
            this.statusStrip1.TabIndex = 2;
            this.statusStrip1.Text = "statusStrip1";
            // 
            // Log4NetSimpleViewer
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(506, 266);
            this.Controls.Add(this.statusStrip1);
            this.Controls.Add(this.textBox1);
            this.Controls.Add(this.buttonClearLog);
            this.Name = "Log4NetSimpleViewer";
            this.Text = "Debug Reaper";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        private void buttonClearLog_Click(object sender, EventArgs e)
        {
            this.textBox1.Clear();
        }        
    }
}
