-- The program's local login-history database (file named by the AccessDataBase setting).
create table mysystable (id integer primary key autoincrement, orgname text, username text, orgid text, userid text, lastlogin text, mpassword text);
