-- GoPano's database schema, with just the columns that the data classes name.
-- In the Access database the Q_ names are saved queries; here they are plain tables
-- holding the rows those queries give.
CREATE TABLE 画像マスタ (ID INTEGER PRIMARY KEY AUTOINCREMENT, 物件番号 INTEGER, 種類 INTEGER, 表示順 INTEGER, 公開 INTEGER, 画像公開 INTEGER, コメント TEXT, 簡易コメント TEXT);
CREATE TABLE B_取扱物件 (物件番号 INTEGER PRIMARY KEY, 画像有無コード TEXT, 画像公開方式 INTEGER, 元付業者No INTEGER, 客付業者No INTEGER);
CREATE TABLE B_不要物件 (物件番号 INTEGER PRIMARY KEY, 画像有無コード TEXT, 画像公開方式 INTEGER, 元付業者No INTEGER, 客付業者No INTEGER);
CREATE TABLE Q_取扱物件諸費用1 (諸費用物件番号1 INTEGER, 諸費用名1 TEXT, 諸費用額1 INTEGER);
CREATE TABLE Q_取扱物件諸費用2 (諸費用物件番号2 INTEGER, 諸費用名2 TEXT, 諸費用額2 INTEGER);
CREATE TABLE Q_取扱物件諸費用3 (諸費用物件番号3 INTEGER, 諸費用名3 TEXT, 諸費用額3 INTEGER);
CREATE TABLE Q_取扱物件諸費用4 (諸費用物件番号4 INTEGER, 諸費用名4 TEXT, 諸費用額4 INTEGER);
CREATE TABLE Q_不要物件諸費用1 (諸費用物件番号1 INTEGER, 諸費用名1 TEXT, 諸費用額1 INTEGER);
CREATE TABLE Q_不要物件諸費用2 (諸費用物件番号2 INTEGER, 諸費用名2 TEXT, 諸費用額2 INTEGER);
CREATE TABLE Q_不要物件諸費用3 (諸費用物件番号3 INTEGER, 諸費用名3 TEXT, 諸費用額3 INTEGER);
CREATE TABLE Q_不要物件諸費用4 (諸費用物件番号4 INTEGER, 諸費用名4 TEXT, 諸費用額4 INTEGER);
CREATE TABLE Q_取扱物件接道1 (接道物件番号1 INTEGER, 接道種別1 TEXT, 位置指定1 TEXT, 接道方向1 TEXT, 幅員1 TEXT, 接面1 TEXT);
CREATE TABLE Q_取扱物件接道2 (接道物件番号2 INTEGER, 接道種別2 TEXT, 位置指定2 TEXT, 接道方向2 TEXT, 幅員2 TEXT, 接面2 TEXT);
CREATE TABLE Q_取扱物件接道3 (接道物件番号3 INTEGER, 接道種別3 TEXT, 位置指定3 TEXT, 接道方向3 TEXT, 幅員3 TEXT, 接面3 TEXT);
CREATE TABLE Q_取扱物件接道4 (接道物件番号4 INTEGER, 接道種別4 TEXT, 位置指定4 TEXT, 接道方向4 TEXT, 幅員4 TEXT, 接面4 TEXT);
CREATE TABLE Q_不要物件接道1 (接道物件番号1 INTEGER, 接道種別1 TEXT, 位置指定1 TEXT, 接道方向1 TEXT, 幅員1 TEXT, 接面1 TEXT);
CREATE TABLE Q_不要物件接道2 (接道物件番号2 INTEGER, 接道種別2 TEXT, 位置指定2 TEXT, 接道方向2 TEXT, 幅員2 TEXT, 接面2 TEXT);
CREATE TABLE Q_不要物件接道3 (接道物件番号3 INTEGER, 接道種別3 TEXT, 位置指定3 TEXT, 接道方向3 TEXT, 幅員3 TEXT, 接面3 TEXT);
CREATE TABLE Q_不要物件接道4 (接道物件番号4 INTEGER, 接道種別4 TEXT, 位置指定4 TEXT, 接道方向4 TEXT, 幅員4 TEXT, 接面4 TEXT);
CREATE TABLE Q_元付業者 (元付業者番号 INTEGER, 元付業者名 TEXT, 元付業者Tel TEXT, 元付業者Fax TEXT, 元付業者Email TEXT, 元付業者URL TEXT, 元付業者携帯電話 TEXT);
CREATE TABLE Q_客付業者 (客付業者番号 INTEGER, 客付業者名 TEXT, 客付業者Tel TEXT, 客付業者Fax TEXT, 客付業者Email TEXT, 客付業者URL TEXT, 客付業者携帯電話 TEXT);
