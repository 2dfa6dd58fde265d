-- The site's database (the pages' Access tables), in SQLite. start.sh and the tests make App_Data/gwyks.db from it.
CREATE TABLE baseinfo (
  id INTEGER PRIMARY KEY AUTOINCREMENT,
  bottinfo TEXT,
  xzjy TEXT,
  left1 TEXT,
  ztzl TEXT,
  onlinetel TEXT,
  toplink TEXT,
  bottlink TEXT,
  rightpic11 TEXT,
  rightpic12 TEXT,
  rightpic13 TEXT,
  rightpic14 TEXT,
  rightpic15 TEXT,
  rightpica1 TEXT,
  rightpica2 TEXT,
  rightpica3 TEXT,
  rightpica4 TEXT,
  rightpica5 TEXT,
  rightpic21 TEXT,
  rightpic22 TEXT,
  rightpic23 TEXT,
  rightpic24 TEXT,
  rightpic25 TEXT,
  rightpicb1 TEXT,
  rightpicb2 TEXT,
  rightpicb3 TEXT,
  rightpicb4 TEXT,
  rightpicb5 TEXT,
  rightpic31 TEXT,
  rightpic32 TEXT,
  rightpic33 TEXT,
  rightpic34 TEXT,
  rightpic35 TEXT,
  rightpicc1 TEXT,
  rightpicc2 TEXT,
  rightpicc3 TEXT,
  rightpicc4 TEXT,
  rightpicc5 TEXT,
  rightpic41 TEXT,
  rightpic42 TEXT,
  rightpic43 TEXT,
  rightpic44 TEXT,
  rightpic45 TEXT,
  rightpicd1 TEXT,
  rightpicd2 TEXT,
  rightpicd3 TEXT,
  rightpicd4 TEXT,
  rightpicd5 TEXT,
  rightwav1 TEXT,
  rightwav2 TEXT,
  rightwav3 TEXT,
  rightwav4 TEXT,
  banner1 TEXT,
  banner2 TEXT,
  banner3 TEXT,
  bannertop TEXT,
  menu1 TEXT,
  menu2 TEXT,
  menu3 TEXT,
  menudh TEXT
);
CREATE TABLE anclass (anclassid INTEGER PRIMARY KEY AUTOINCREMENT, classname TEXT, anclassidorder INTEGER, anweb TEXT, showorder INTEGER);
CREATE TABLE nclass (nclassid INTEGER PRIMARY KEY AUTOINCREMENT, anclassid INTEGER, classname TEXT, nclassidorder INTEGER, nweb TEXT);
CREATE TABLE SysAdmin (id INTEGER PRIMARY KEY AUTOINCREMENT, AdminName TEXT, AdminPass TEXT, bm TEXT, QuanXian TEXT);
CREATE TABLE zbtype (id INTEGER PRIMARY KEY AUTOINCREMENT, zbname TEXT, zbqx TEXT);
CREATE TABLE jtlink (id INTEGER PRIMARY KEY AUTOINCREMENT, linkname TEXT, linkorder INTEGER, linkurl TEXT, linkpic TEXT);
CREATE TABLE tp (id INTEGER PRIMARY KEY AUTOINCREMENT, xmname TEXT, xmsum INTEGER);
CREATE TABLE Product (ProductID INTEGER PRIMARY KEY AUTOINCREMENT, ClassID INTEGER, anClassID INTEGER, ProductName TEXT, Content TEXT, smallPic TEXT,
  ChangeDate TEXT, infofrom TEXT, xyflag INTEGER, newsflag INTEGER, ggflag INTEGER, flvfile TEXT, floatflag INTEGER);

INSERT INTO baseinfo (bottinfo) VALUES ('');
INSERT INTO tp (id, xmname, xmsum) VALUES (1, '投票', 1);
INSERT INTO zbtype (zbname, zbqx) VALUES ('管理员', '导航管理,用户管理,友情链接,基本信息,投票管理,信息管理,组别管理,右栏管理,');
-- admin / admin: the password is stored as the pages store it, repdyh(EDcode(password, 2)).
INSERT INTO SysAdmin (AdminName, AdminPass, bm, QuanXian) VALUES ('admin', 'HX\' || char(19) || '{', '办公室', '管理员');
