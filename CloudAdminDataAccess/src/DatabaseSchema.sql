-- Tables of a database environment (DatabaseDataAccessor, MariaDB/MySQL). Run on an empty database at
-- login; every statement leaves existing tables alone. Ids are Guids in their 36-character form.
CREATE TABLE IF NOT EXISTS scheme_version (
  version INT NOT NULL
);

CREATE TABLE IF NOT EXISTS base_items (
  item_id CHAR(36) NOT NULL PRIMARY KEY,
  parent_item_id CHAR(36) NOT NULL,
  node_type_id CHAR(36) NOT NULL,
  image_id CHAR(36) NOT NULL,
  user_id CHAR(36) NOT NULL,
  external_id VARCHAR(255) NULL,
  item_text VARCHAR(1024) NULL,
  description TEXT NULL,
  private_item TINYINT(1) NOT NULL,
  sort_childs TINYINT(1) NOT NULL,
  parent_sort TINYINT(1) NOT NULL,
  item_sequence INT NOT NULL,
  INDEX (parent_item_id)
);

CREATE TABLE IF NOT EXISTS properties (
  item_id CHAR(36) NOT NULL,
  properties_id CHAR(36) NOT NULL,
  user_id CHAR(36) NOT NULL,
  xml_data LONGTEXT NULL,
  PRIMARY KEY (item_id, properties_id, user_id)
);

CREATE TABLE IF NOT EXISTS properties_usage (
  item_id CHAR(36) NOT NULL,
  properties_id CHAR(36) NOT NULL,
  user_id CHAR(36) NOT NULL,
  usage_type INT NOT NULL,
  PRIMARY KEY (item_id, properties_id, user_id)
);

CREATE TABLE IF NOT EXISTS item_roles (
  item_id CHAR(36) NOT NULL,
  role_id CHAR(36) NOT NULL,
  PRIMARY KEY (item_id, role_id)
);

CREATE TABLE IF NOT EXISTS logs (
  log_id CHAR(36) NOT NULL PRIMARY KEY,
  log_type INT NOT NULL,
  item_id CHAR(36) NOT NULL,
  item_name VARCHAR(1024) NULL,
  username VARCHAR(255) NULL,
  computername VARCHAR(255) NULL,
  details LONGTEXT NULL,
  log_timestamp DATETIME(3) NOT NULL,
  INDEX (log_type, log_timestamp)
);

CREATE TABLE IF NOT EXISTS security_groups (
  group_id CHAR(36) NOT NULL PRIMARY KEY,
  groupname VARCHAR(255) NULL,
  description TEXT NULL,
  built_in TINYINT(1) NOT NULL
);

CREATE TABLE IF NOT EXISTS security_group_users (
  id CHAR(36) NOT NULL PRIMARY KEY,
  group_id CHAR(36) NOT NULL,
  username VARCHAR(255) NULL,
  domain VARCHAR(255) NULL,
  sid VARCHAR(255) NULL,
  user_type INT NOT NULL,
  INDEX (group_id)
);

CREATE TABLE IF NOT EXISTS security_assignments (
  item_id CHAR(36) NOT NULL,
  group_id CHAR(36) NOT NULL,
  group_name VARCHAR(255) NULL,
  security_ident VARCHAR(255) NOT NULL,
  PRIMARY KEY (item_id, group_id, security_ident)
);

CREATE TABLE IF NOT EXISTS console_users (
  id CHAR(36) NOT NULL PRIMARY KEY,
  username VARCHAR(255) NULL,
  domain VARCHAR(255) NULL,
  sid VARCHAR(255) NULL,
  user_type INT NOT NULL
);
