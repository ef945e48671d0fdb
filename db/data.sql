-- Rows the program cannot run without: the system row of company 1, the other-name switches
-- (MAIN 999) and the message texts.
INSERT INTO SYSTM VALUES (1, 4, 31, '', '', '株式会社サンプル商事', '');
INSERT INTO SNAME (KAISYA, MAIN, SUB, VALUE1, NM) VALUES
    (1, 999, 28, 0, '帳合先表示'), (1, 999, 34, 0, '数量少数桁'), (1, 999, 40, 0, '店舗別商品'),
    (1, 999, 49, 0, 'カラー名称'), (1, 999, 50, 0, 'サイズ名称');
INSERT INTO PRINTSEQ (KAISYA, PGMID, SEQ) VALUES (1, 'SK0305', 0);
INSERT INTO MESSAGE (NO, MSG) VALUES
    (15, '該当するデータがありません。'),
    (17, '入力エラーがあります。訂正してから実行してください。'),
    (20, 'ファイルに書き出せません。書出し先を確認してください。'),
    (21, 'ＣＳＶ書出しを中止しました。'),
    (22, '書出しを中止しました。'),
    (23, 'ファイルが使用中です。閉じてから実行してください。'),
    (24, '印刷中です。しばらくお待ちください。'),
    (25, '印刷が終了しました。'),
    (26, 'ＣＳＶ書出し中です。'),
    (27, 'ＣＳＶ書出しが終了しました。'),
    (28, 'ＰＤＦ書出し先を指定してください。'),
    (29, 'ＰＤＦ書出し中です。'),
    (87, '＊＊商品未登録＊＊'),
    (90, '画面定義ファイルが読めません。');
