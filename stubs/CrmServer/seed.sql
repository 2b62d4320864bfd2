-- Data of the CRM web service stand-in, made afresh at each start.
create table org (id integer primary key, name text);
create table crm_yh (id integer primary key, orgid integer, crm_yhname text, crm_qm text, crm_jiandang text, crm_jiaose text, usbkey text, password text, usertype text);
insert into org values (1, 'demo');
insert into crm_yh values (1, 1, 'admin', '系统管理员', '管理员简档', '管理员', '', 'admin', '系统管理员');
insert into crm_yh values (2, 1, 'zhangsan', '张三', '销售简档', '销售', 'k-zs', 'zs123', '普通用户');
insert into crm_yh values (3, 1, 'lisi', '李四', '销售简档', '销售经理', '', 'ls123', '普通用户');
