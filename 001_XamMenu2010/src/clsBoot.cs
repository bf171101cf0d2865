/*
 * Lets only one copy of the menu run system-wide: Main opens a named global mutex, runs frmMenu
 * only when the mutex is free right away, and otherwise shows an error and exits.
 */
using System;
using System.Threading;
using System.Windows.Forms;
using Microsoft.VisualBasic;

namespace XamMenu2010
{
    public class clsBoot
    {
        private static Mutex mutexObject;

        public clsBoot()
        {
        }

        // メモ：アプリケーションの起動用エントリポイント(つまりMain)は必ずSTAでなければいけません
        // この属性を付与しないとフォーム(OLE)がクリップボードにアクセスできません
        [STAThread]
        public static void Main()
        {
            string[] argv = Environment.GetCommandLineArgs();
            string strGlobalKey = "Global\\Xam2010Menu";

            // ２重起動防止（グローバルスコープ）：他のプロセスとの相互依存関係のある起動処理を前にもってくる
            try
            {
                mutexObject = new Mutex(false, strGlobalKey);
            }
            catch (Exception ex) when (ex is ApplicationException || ex is UnauthorizedAccessException)
            {
                 Interaction.MsgBox("Xam2010起動メニューは２つ同時には起動できません。",
                    MsgBoxStyle.Critical, "エラー");
                return;
            }
            // A zero timeout never waits, so a mutex held by another process sends control
            // straight to the else branch.
            if (mutexObject.WaitOne(0, false))
            {
                // 起動メニュー起動
                frmMenu frm = new frmMenu();
                // argv[0] is the program path, so this holds only with exactly one user argument,
                // which reaches the form trimmed through Tag.
                if (1 == argv.GetUpperBound(0))
                {
                    frm.Tag = Strings.Trim(argv[Information.UBound(argv, 1)]);
                }
                frm.Visible = false;
                Application.EnableVisualStyles();
                Application.Run(frm);
                frm.Close();
                frm = null;
                // This runs only after Application.Run returns, when the form's message loop has
                // ended.
                mutexObject.ReleaseMutex();
            }
            else
            {
                 Interaction.MsgBox("Xam2010起動メニューは２つ同時には起動できません。",
                    MsgBoxStyle.Critical, "エラー");
                return;
            }
            mutexObject.Close();
        }
    }
}
