/*
 * Fills caller-supplied hashtables with localized strings, choosing the set by the prefix of a
 * culture name. PopulateForCurrentCulture passes the current culture's name to PopulateForCulture.
 * Names starting with "ja" add Japanese property descriptions to cat only, and any other name
 * leaves the tables unchanged. None of the code shown writes to enums, str or widget.
 */
using System;
using System.Collections;

namespace App.Util.Localization
{
    internal class LocalizationTables
    {
        internal static void PopulateForCurrentCulture(Hashtable cat, Hashtable enums, Hashtable str, Hashtable widget)
        {
            PopulateForCulture(cat, enums, str, widget, System.Globalization.CultureInfo.CurrentCulture.Name);
        }

        /// <summary>
        /// locID must not be null, because StartsWith is called on it directly. Matching is by
        /// prefix only, so "ja" and "ja-JP" both pick the Japanese set.
        /// </summary>
        internal static void PopulateForCulture(Hashtable cat, Hashtable enums, Hashtable str, Hashtable widget, string locID)
        {
            // "en", "en-US" and "en-GB" all return here without adding anything. A name such as
            // "de-DE" also adds nothing, reaching the final return.
            if (locID.StartsWith("en")) // en, en-US, en-GB
            {
                return;
            }
            else if (locID.StartsWith("ja")) // ja-JP
            {
                // Hashtable.Add throws on a duplicate key, so cat must not already hold these
                // keys. Running this branch twice on the same table fails at this first entry.
                cat.Add("AddItem", @"グリッドへ行を追加します。");

                cat.Add("PaperKind", @"ドキュメントのデフォルトページのサイズを取得または設定します。");
                cat.Add("Landscape", @"ドキュメントのデフォルトページの用紙方向を取得または設定します。");

                cat.Add("DocumentInfo", @"このドキュメントについての情報（作成者など）を含むオブジェクトを取得します。");
                cat.Add("Security", @"このドキュメントのセキュリティ（パスワードなど）を制御するオブジェクトを取得します。");
                cat.Add("FontType", @"ドキュメントに保存されるフォントの種類を取得または設定します。");
                cat.Add("Compression", @"ドキュメントを保存するときに使用する圧縮レベルを取得または設定します。");
                cat.Add("ImageQuality", @"ドキュメントを保存するときに使用するイメージ品質を取得または設定します。");
                cat.Add("Pages", @"ドキュメントを構成する PdfPage オブジェクトのコレクションを取得します。");
                cat.Add("Bookmarks", @"ドキュメントのアウトラインを構成する PdfBookmark オブジェクトのコレクションを取得します。");

                cat.Add("Title", @"PDF ドキュメントのタイトルを取得または設定します。");
                cat.Add("Creator", @"オリジナルのドキュメントを作成したアプリケーション名を取得または設定します。");
                cat.Add("Author", @"PDF ドキュメントの作成者を取得または設定します。");
                cat.Add("Producer", @"PDF ドキュメントを作成したアプリケーション名を取得または設定します。");
                cat.Add("Subject", @"PDF ドキュメントの主題を取得または設定します。");
                cat.Add("Keywords", @"PDF ドキュメントに関連付けるキーワードを取得または設定します。");

                cat.Add("OwnerPassword", @"PDF ドキュメントの変更を許可するために必要なパスワードを取得または設定します。");
                cat.Add("UserPassword", @"PDF ドキュメントの閲覧に必要なパスワードを取得または設定します。");
                cat.Add("AllowPrint", @"PDF ドキュメントの印刷を許可するかどうかを取得または設定します。");
                cat.Add("AllowCopyContent", @"PDF ドキュメントの内容のコピーを許可するかどうかを取得または設定します。");
                cat.Add("AllowEditContent", @"PDF ドキュメントの内容の編集を許可するかどうかを取得または設定します。");
                cat.Add("AllowEditAnnotations", @"PDF ドキュメント内の注釈の編集を許可するかどうかを取得または設定します。");

                return;
            }
            return;
        }
    }
}
