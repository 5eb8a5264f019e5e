-- Tables as the screen forms their names with the year tag 2026 (sYearTag in App.config).
create table if not exists glmast2026 (
  brancode int not null, vochtype varchar(10) not null, vochno varchar(20) not null, vochdate date,
  linkvochtype varchar(10), linkvochno varchar(20), vendcode varchar(20), corrcode varchar(20),
  cheqno varchar(20), cheqdate date, cheqdrwn varchar(60), cheqamnt decimal(15,2), advamnt decimal(15,2),
  iscancel int default 0, cancuser varchar(30), cancdate datetime,
  primary key (brancode, vochtype, vochno));
create table if not exists gltran2026 (
  brancode int not null, vochtype varchar(10) not null, vochno varchar(20) not null, tranno int not null,
  acctcode varchar(20), trantype varchar(20), invno varchar(50), invamnt decimal(15,2), whtaxpct decimal(7,2),
  whtaxamnt decimal(15,2), valueafterwhtax decimal(15,2), paidamnt decimal(15,2), valueafterpaid decimal(15,2),
  discamnt decimal(15,2), valueafterdisc decimal(15,2), invbal decimal(15,2), iscancel int default 0,
  primary key (brancode, vochtype, vochno, tranno));
-- accttype: BANK for bank accounts, VEND for suppliers.
create table if not exists glaccts2026 (
  brancode int not null, acctcode varchar(20) not null, acctdesc varchar(60), accttype varchar(10),
  closbal decimal(15,2), primary key (brancode, acctcode));
create table if not exists branch (brancode int primary key, brandesc varchar(60));
