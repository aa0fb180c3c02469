-- The table the example's SQL variable "Contact" reads (MariaDB database docurouter_test, see tests/run.sh).
CREATE TABLE IF NOT EXISTS docurouter_test.customers_example (number VARCHAR(20) PRIMARY KEY, contact VARCHAR(100));
REPLACE INTO docurouter_test.customers_example VALUES ('10001', 'Ms. Smith');
