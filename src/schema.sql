-- The company database's tables as the GL helpers read them (sYearTag "").
create table dmmast (vochtype varchar(10), brancode int, vochno varchar(9));
create table glmast (vochtype varchar(10), brancode int, vochno varchar(9));
create table glaccts (acctcode varchar(20), acctdesc varchar(100), brancode int, accttype varchar(30), ctrldetl int, openamnt numeric(18,2), iscancel int);
create table adbranches (brancode int, brandesc varchar(100));
create table glacctgroup (acctgroup varchar(30));
create table glAcctType (accttype varchar(30));
create table glcontrols (ctrlcode varchar(20), ctrldesc varchar(100), accttype varchar(30));
create table gltran (acctcode varchar(20), amount numeric(18,2), drcrsign int, iscancel int);
create table gltranlink (dracctcode varchar(20), dramount numeric(18,2), cracctcode varchar(20), cramount numeric(18,2), iscancel int);
