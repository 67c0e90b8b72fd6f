/*
 * Shows a tray icon with an Exit menu and displays balloon notices. The constructor builds the
 * icon on its own STA thread, which runs a message loop for the icon's lifetime. It blocks until
 * that thread signals that the icon and window handle exist. alert can then be called from any
 * thread and marshals itself onto the icon's thread.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;

public class TrayIcon : System.Windows.Forms.Form
{
    private NotifyIcon notifyIcon;
    private ContextMenu contextMenu;
    private System.Windows.Forms.MenuItem menuItem;
    private Thread showThread;
    /// <summary>
    /// Set by the icon thread once the handle exists; the constructor waits on it.
    /// </summary>
    private ManualResetEvent iconCreated = new ManualResetEvent(false);
    private System.ComponentModel.IContainer components;

    public TrayIcon()
    {
        showThread = new Thread(delegate ()
        {
            components = new System.ComponentModel.Container();
            contextMenu = new System.Windows.Forms.ContextMenu();
            menuItem = new System.Windows.Forms.MenuItem();

            // Initialize contextMenu
            contextMenu.MenuItems.AddRange(
            new System.Windows.Forms.MenuItem[] { menuItem });

            // Initialize menuItem
            menuItem.Index = 0;
            menuItem.Text = "E&xit";
            menuItem.Click += new System.EventHandler(menuItem_Click);
            ClientSize = new System.Drawing.Size(292, 266);
            this.Text = "Notify Icon Example";
            notifyIcon = new NotifyIcon(components);
            if (File.Exists(Directory.GetCurrentDirectory() + @"\icon.ico"))
            {
                notifyIcon.Icon = new Icon(Directory.GetCurrentDirectory() + @"\icon.ico");
            }
            else
            {
                // Falls back to the system application icon when the current working directory has
                // no icon.ico.
                notifyIcon.Icon = new Icon(SystemIcons.Application, 40, 40);
            }
            notifyIcon.ContextMenu = this.contextMenu;
            notifyIcon.Text = "RxConnect Update Service";
            notifyIcon.Visible = true;
            notifyIcon.DoubleClick += new EventHandler(notifyIcon_DoubleClick);
            CreateHandle(); // so that alert can Invoke onto this thread, which owns the icon
            iconCreated.Set();
            Application.Run();
        });
        showThread.SetApartmentState(ApartmentState.STA);
        // As a background thread, its message loop does not keep the process alive once the
        // foreground threads end.
        showThread.IsBackground = true;
        showThread.Start();
        // Blocks until the handle exists, so InvokeRequired and Invoke in alert work as soon as
        // construction returns.
        iconCreated.WaitOne();
    }

    /// <summary>
    /// When called off the icon thread, it re-enters itself through Invoke on that thread and waits
    /// there, then shows the message with 500 as the timeout argument.
    /// </summary>
    public void alert(string message)
    {
        if (InvokeRequired)
        {
            Invoke(new Action<string>(alert), message);
            return;
        }
        notifyIcon.BalloonTipText = message;
        notifyIcon.BalloonTipIcon = ToolTipIcon.Info;
        notifyIcon.BalloonTipTitle = "Notice";
        notifyIcon.ShowBalloonTip(500);
    }

    /// <summary>
    /// Disposing the container also disposes the NotifyIcon created with it.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
        if (disposing)
            if (components != null)
                components.Dispose();
        base.Dispose(disposing);
    }

    private void notifyIcon_DoubleClick(System.Object Sender, System.EventArgs e)
    {
        Debug.WriteLine("Double Click recieved");
    }

    /// <summary>
    /// Hides the icon first so it is not left in the tray, then ends the whole process with exit
    /// code 1.
    /// </summary>
    private void menuItem_Click(System.Object Sender, System.EventArgs e)
    {
        // Close the form, which closes the application.
        notifyIcon.Visible = false;
        Environment.Exit(1);
    }
}
